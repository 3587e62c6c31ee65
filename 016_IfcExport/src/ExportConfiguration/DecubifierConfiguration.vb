Imports Belritro.simplebim.Developer.Core
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.Libraries.IFC4

Namespace ExportConfiguration
Friend Class DecubifierConfiguration

#Region "Configuration & Sources"

    ''' <summary>
    ''' The module configuration.
    ''' </summary>
    Private _Configuration As ModuleConfiguration

    ''' <summary>Holds the reference to the IFC model supplied as a source.</summary>
    Private _SourceModel As Model

    Private _MVDFromMetadata_hasBeenChecked As Boolean

    Friend Sub New()
        _Configuration = New ModuleConfiguration()
    End Sub

    Friend Sub Load(model As Model)
        _SourceModel = model
        ' Load must run before IsIfc, since this flag is set only here; model must not be Nothing
        ' because its Metadata is read at once.
        _MVDFromMetadata_hasBeenChecked = _SourceModel.Metadata.ContainsValue(StringLookup.StringTable.GetString(2914), StringLookup.StringTable.GetString(2934))
    End Sub

#End Region

#Region "Configuration Properties"

    Friend Function GetConfiguration() As ModuleConfiguration
        Return _Configuration
    End Function

    Friend Function GetFormattedName() As String
        Dim value As String = String.Empty
        ' With no stored value the empty string is returned unformatted.
        If _Configuration.TryGetValue(StringLookup.StringTable.GetString(2954), value) Then
            value = String.Format(StringLookup.StringTable.GetString(2976), value)
        End If
        Return value
    End Function

    Friend Sub SetSchemaName(value As String)
        ' A blank or whitespace-only value is never stored.
        If Not String.IsNullOrWhiteSpace(value) Then _Configuration.Add(StringLookup.StringTable.GetString(3014), value) Else _Configuration.Remove(StringLookup.StringTable.GetString(2992))
    End Sub

    Friend Function IsIfc() As Boolean
        Return _MVDFromMetadata_hasBeenChecked
    End Function

    ''' <summary>
    ''' Maps the configured output view to the IFC4 version: both IFC4 views export as Ifc4, the
    ''' version the exporter writes.
    ''' </summary>
    Friend Function GetIfcVersion() As IfcVersion
        Dim ifcVersion As IfcVersion
        Dim mvd As String

        mvd = String.Empty
        ' A missing key returns Unknown before any comparison, so mvd is never compared while
        ' unset.
        If Not _Configuration.TryGetValue(StringLookup.StringTable.GetString(3036), mvd) Then
            Return IfcVersion.Unknown
        End If

        ' Case is ignored, so any casing of the stored view maps alike; every other value,
        ' including empty, ends as Unknown.
        If mvd.Equals(StringLookup.StringTable.GetString(3060), StringComparison.OrdinalIgnoreCase) Then Return IfcVersion.Ifc4

        If mvd.Equals(StringLookup.StringTable.GetString(3076), StringComparison.OrdinalIgnoreCase) Then
            ifcVersion = IfcVersion.Ifc4
        Else
            Return IfcVersion.Unknown
        End If

        Return ifcVersion
    End Function

#End Region

End Class
End Namespace
