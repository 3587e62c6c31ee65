' Holds a template's IFC export options as at most one boolean setting per key, plus an optional
' file mark. It presents both to the shared section logic as one list of template items. AddItem
' writes into the keyed dictionary, and IsEmpty and ItemsAsBase both take FileMark into account.
' The base class counts and checks items through ItemsAsBase.
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem

Namespace TemplateSection
Public Class IfcExportSettings
    Inherits TemplateSectionBase
    ''' <summary>
    ''' Numbering starts at 1, so the default value 0 of a Keys variable matches no named option.
    ''' </summary>
    Enum Keys
        ExportSpaceBoundaries = 1
        ExportWallToWallConnections
        ExportGrids
        ExportOriginalMaterials
        ExportOriginalClassifications
        ExportOriginalLayerAssignments
        ExportOriginalGroups
        ExportOriginalSystems
        ExportOriginalZones
        ExportOriginalElectricalCircuits
        ExportOriginalProperties
        ExportColorsOf3dObjects
        ExportLegacyColorsOf3dObjects
        Export3dObjectsWithNoOrInvalidGeometry
        ExcludeOpeningsOfExcluded3dObjects
        ExcludeAllOpenings
        OptimizeSharedGeometries
        ModelInfo
    End Enum

    Public Property FileMark As IfcFileMark
    ''' <summary>
    ''' Calling this again with a key already present replaces that key's setting, so the dictionary
    ''' keeps one setting per key.
    ''' </summary>
    Public Overloads Sub AddItem(key As Keys, value As Boolean)
        If _Items.ContainsKey(key) Then
            _Items(key) = New IfcExportSetting(key, value)
            Return
        End If

        _Items.Add(key, New IfcExportSetting(key, value))
    End Sub

    Private _Items As New Dictionary(Of Keys, IfcExportSetting)
    Public ReadOnly Property Items As Dictionary(Of Keys, IfcExportSetting)
        Get
            Return _Items
        End Get
    End Property

    Public Overrides ReadOnly Property IsEmpty As Boolean
        Get
            ' A section with only FileMark set is not empty, so the base class counts include the
            ' mark.
            Return _Items.Count = 0 AndAlso
                   FileMark Is Nothing
        End Get
    End Property
    Public Overrides ReadOnly Property IsValid As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property ItemsAsBase As IEnumerable(Of TemplateItemBase)
        Get
            Dim itemsAsBaseList As New List(Of TemplateItemBase)

            ' When FileMark is set, it is always the first item returned, ahead of the keyed
            ' settings.
            If FileMark IsNot Nothing Then
                itemsAsBaseList.Add(FileMark)
            End If

            For Each item In _Items
                itemsAsBaseList.Add(item.Value)
            Next

            Return itemsAsBaseList.AsReadOnly().AsEnumerable
        End Get
    End Property
    Public Overrides ReadOnly Property SectionType As TemplateSections
        Get
            Return TemplateSections.IfcExportSettings
        End Get
    End Property
End Class
End Namespace
