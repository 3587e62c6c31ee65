Imports Belritro.simplebim.Developer.Core
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex
Imports Belritro.simplebim.Developer.Core.Units
Imports System.Collections.ObjectModel

' Members of IfcExporter that Decubifier.Module and the other partials call and no file declares,
' written from their callers. Where one helper stood under several names, the callers
' were pointed at one of them.
Namespace IfcExport
Partial Friend NotInheritable Class IfcExporter

    ''' <summary>
    ''' The exporter writes the view's model into the engine model behind modelHandle, in the
    ''' given IFC version, with the switches of the export configuration.
    ''' </summary>
    Friend Sub New(ByVal modelView As ModelView, ByVal modelHandle As Long, ByVal ifcVersion As IfcVersion, ByVal configuration As ExportConfiguration.DecubifierConfiguration)
        _modelView = modelView
        _model = modelView.Model
        _cube = _model.Cube
        _modelHandle = modelHandle
        _ifcVersion = ifcVersion
        ExportOptions = configuration

        ' Instance ids are kept by row key; row keys are unique in the process, so the range is the model's rows'.
        Dim minKey As Integer = Integer.MaxValue, maxKey As Integer = Integer.MinValue
        For Each table As Table In _model.Tables
            For Each row As Row In table.Rows
                minKey = System.Math.Min(minKey, row.KeyValue)
                maxKey = System.Math.Max(maxKey, row.KeyValue)
            Next
        Next
        If minKey > maxKey Then minKey = 0 : maxKey = 0
        _instanceIds = New KeyRangeDictionary(Of Long)(minKey, maxKey)
        AttributeGroups = New ReadOnlyDictionary(Of String, ReadOnlyCollection(Of String))(New Dictionary(Of String, ReadOnlyCollection(Of String))())
        PropertyNameMap = New Dictionary(Of String, String)()
        PropertyUnits = New Dictionary(Of String, String)()
        PropertyValues = New Dictionary(Of String, String)()
        _rowStates = New Dictionary(Of RowView, IdentitySets.IdentitySet)()
        ClassIdMap = New ChainedBigDictionary(Of Geometry.Point3D, Long)(1000)
        DoubleKeyCache = New ChainedBigDictionary(Of Geometry.Point3D, Long)(1000)
        GeometryItemIds = New ChainedBigDictionary(Of ReferenceGeometryItemKey, Long)(1000)
        RowLinks = New ChainedBigDictionary(Of Row, RowEntries.RowEntry)(1000)
        RowFlagMap = New ChainedBigDictionary(Of Row, Boolean)(1000)
        GeometryItemIndex = New ChainedBigDictionary(Of ReferenceGeometryItemKey, Integer)(1000)
        CellsByRow = New ChainedBigDictionary(Of Row, Dictionary(Of ColumnKey, Cell))(1000)
        UnitScales = New Dictionary(Of UnitDefinitionBase, Long)()

        ' LoadModelOptions reads _model, so it runs after the model is set.
        LoadModelOptions(configuration.GetConfiguration())
    End Sub

    ''' <summary>
    ''' CollectMatchingIds and ExportModel work on MainTable; without it they are skipped.
    ''' </summary>
    Friend Function IsModelReady() As Boolean
        Return MainTable IsNot Nothing
    End Function

    ''' <summary>
    ''' The primary classification excludes a table (see HasClassificationWithoutExclusion).
    ''' </summary>
    Friend Function IsTableExcluded(ByVal table As Table) As Boolean
        Return table.Classifications.Contains(PrimaryClassKey)
    End Function

    ''' <summary>
    ''' The engine keeps the instances; the exporter's id map is closed before the model is saved.
    ''' </summary>
    Friend Sub FinalizeModel()
        _instanceIds.Close()
    End Sub

    Friend Function IsOptionEnabled(ByVal options As ModuleConfiguration, ByVal key As String) As Boolean
        Dim value As String = Nothing
        Dim enabled As Boolean
        Return options.TryGetValue(key, value) AndAlso Boolean.TryParse(value, enabled) AndAlso enabled
    End Function

    ''' <summary>
    ''' Writes each property set of a group (set name, properties) through WriteRowProperties into
    ''' propertySetEntity, recording the rows in rowToInstance.
    ''' </summary>
    Private Sub WriteFieldPropertySet(ByVal groupEntity As Long, ByVal propertySets As Dictionary(Of String, List(Of RowGroupProperty)), ByVal rowViews As RowViewCollection, ByRef propertySetEntity As Long, ByRef rowToInstance As Dictionary(Of RowView, IdentitySets.IdentitySet))
        For Each propertySet As KeyValuePair(Of String, List(Of RowGroupProperty)) In propertySets
            WriteRowProperties(propertySet.Key, rowViews, propertySet.Value, propertySetEntity, rowToInstance)
        Next
    End Sub

#Region "Attribute writing"

    Private Sub PutStringAttribute(ByVal instance As Long, ByVal attributeName As String, ByVal value As String)
        IfcEngine.sdaiPutAttrBN(instance, attributeName, IfcEngine.sdaiUNICODE, GetUnicodeAddress(value))
    End Sub

    Private Sub PutStringAsEnum(ByVal instance As Long, ByVal attributeName As String, ByVal value As String)
        IfcEngine.sdaiPutAttrBN(instance, attributeName, IfcEngine.sdaiENUM, GetPackedAddress(value))
    End Sub

    Private Sub AppendString(ByVal aggregate As Long, ByVal value As String)
        IfcEngine.sdaiAppend(aggregate, IfcEngine.sdaiUNICODE, GetUnicodeAddress(value))
    End Sub

    Private Sub WriteNameAndDescription(ByVal instance As Long, ByVal name As String, ByVal description As String)
        PutStringAttribute(instance, "Name", name)
        PutStringAttribute(instance, "Description", description)
    End Sub

    ''' <summary>
    ''' A new IfcGloballyUniqueId: the 128 bits of a new GUID in the IFC base-64 alphabet, 22
    ''' characters (the first byte gives 2, each following 3 bytes give 4).
    ''' </summary>
    Private Sub AssignGlobalId(ByVal instance As Long)
        Const Digits As String = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz_$"
        Dim hex As String = Guid.NewGuid().ToString("N")
        Dim text As New System.Text.StringBuilder(22)
        Dim start As Integer = 0
        For Each size As Integer In {1, 3, 3, 3, 3, 3}
            Dim value As Integer = Convert.ToInt32(hex.Substring(start * 2, size * 2), 16)
            Dim chars As Integer = If(size = 1, 2, 4)
            For i As Integer = chars - 1 To 0 Step -1
                text.Append(Digits((value >> (6 * i)) And 63))
            Next
            start += size
        Next
        PutStringAttribute(instance, "GlobalId", text.ToString())
    End Sub

    Private Function GetStringEncodingFor(ByVal text As String) As StringEncoding
        For Each c As Char In text
            If AscW(c) > 127 Then Return StringEncoding.Unicode
        Next
        Return StringEncoding.ASCII
    End Function

#End Region

End Class
End Namespace
