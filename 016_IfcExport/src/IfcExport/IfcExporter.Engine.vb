Imports Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine

' Two engine helpers the IfcExporter partials call and no file declares, written from their callers
': WriteHeaderItem (WriteFileHeader) and GetPinnedHandleAddress (CreateComplexUnitInstance).
Namespace IfcExport
Partial Friend NotInheritable Class IfcExporter

    ''' <summary>
    ''' Writes one text item of the STEP file header, at the item and sub-index SetSPFFHeaderItem
    ''' takes, as a null-terminated Unicode string. A field the header row leaves unset (Nothing)
    ''' is not written, so the engine keeps its own default there.
    ''' </summary>
    Private Sub WriteHeaderItem(ByVal ifcModel As Long, ByVal itemIndex As Integer, ByVal itemSubIndex As Integer, ByVal value As String)
        If value Is Nothing Then Return
        SetSPFFHeaderItem(ifcModel, itemIndex, itemSubIndex, sdaiUNICODE, GetUnicodeAddress(value))
    End Sub

    ''' <summary>
    ''' The pinned address of a handle value for an attribute put, as GetPinnedAddress gives it for
    ''' the other attributes of the same instance.
    ''' </summary>
    Private Shared Function GetPinnedHandleAddress(ByVal exporter As IfcExporter, ByVal value As Long) As Long
        Return exporter.GetPinnedAddress(value)
    End Function

End Class
End Namespace
