Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.Math.Double
Imports Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex

' Steps and checks of IfcExporter that Decubifier.Module and the other partials call and no file declares, written from
' their callers. Where a caller tells nothing of what a step does, the step writes nothing.
Namespace IfcExport
Partial Friend NotInheritable Class IfcExporter

    ''' <summary>
    ''' Decubify's step after the first pass over the tables. Nothing in the callers tells what is left to complete on
    ''' the instances that pass made (each gets its GlobalId and owner history when it is created): it writes nothing.
    ''' </summary>
    Friend Sub CompleteInstances()
    End Sub

    ''' <summary>
    ''' Decubify's step after the groups. The relations of the rows are written by ExportAllRows, ExportTableRows and
    ''' ExportGroups; nothing in the callers tells what else this step writes: it writes nothing.
    ''' </summary>
    Friend Sub CompleteRelations()
    End Sub

    ''' <summary>
    ''' The export is complete when every in-scope row of the view has an instance; otherwise Decubify exports the rows
    ''' reached from the main table (ExportTableRows) and the placed rows.
    ''' </summary>
    Friend Function IsExportComplete() As Boolean
        For Each tableView As TableView In _modelView.InScopeTables
            For Each rowView As RowView In tableView.InScopeRows
                If Not _instanceIds.ContainsKey(rowView.KeyValue) Then Return False
            Next
        Next
        Return True
    End Function

    ''' <summary>
    ''' Assigns the exported rows of each group of one kind to the group instance (IfcRelAssignsToGroup), before the
    ''' group properties are written.
    ''' </summary>
    Private Sub ExportGroupMembers(ByVal kindGroups As Dictionary(Of RowViewGroup, Long))
        For Each item As KeyValuePair(Of RowViewGroup, Long) In kindGroups
            Dim members As New List(Of Long)
            Dim memberInstance As Long
            For Each row As Row In item.Key.ModelGroup.Rows
                If _instanceIds.TryGetValue(row.KeyValue, memberInstance) Then members.Add(memberInstance)
            Next
            If item.Value = 0 OrElse members.Count = 0 Then Continue For
            Dim relation As Long = IfcEngine.sdaiCreateInstanceBN(_modelHandle, "IFCRELASSIGNSTOGROUP")
            AssignGlobalId(relation)
            Dim related As Long = IfcEngine.sdaiCreateAggrBN(relation, "RelatedObjects")
            For Each memberInstance In members
                IfcEngine.sdaiAppend(related, IfcEngine.sdaiINSTANCE, memberInstance)
            Next
            IfcEngine.sdaiPutAttrBN(relation, "RelatingGroup", IfcEngine.sdaiINSTANCE, item.Value)
        Next
    End Sub

    ''' <summary>A partial export (IsPartial, which LoadModelOptions reads) does not export every row.</summary>
    Private Function ExportsAllRows() As Boolean
        Return Not IsPartial
    End Function

    ''' <summary>A partial export filters the entries: a row already exported is not exported again.</summary>
    Private Function IsFilterActive() As Boolean
        Return IsPartial
    End Function

    ''' <summary>Rows of tables carrying the UnitClassKey classification write through the column filter (as in ExportRowView).</summary>
    Private Function UsesColumnFilter(ByVal row As Row) As Boolean
        Return row.Table.Classifications.Contains(UnitClassKey)
    End Function

    ''' <summary>An in-scope column enters the written range when it holds values.</summary>
    Private Function IsColumnInScope(ByVal columnView As ColumnView) As Boolean
        Return Not columnView.IsEmpty
    End Function

    ''' <summary>A row is available when it is in the scope of the exported view.</summary>
    Private Function IsRowAvailable(ByVal row As Row) As Boolean
        Dim rowView As RowView = Nothing
        Return _modelView.TryGetInScopeRow(row, rowView)
    End Function

    ''' <summary>
    ''' The value attribute of the quantity entity made for the item (IFC4 IfcPhysicalSimpleQuantity kinds), by the
    ''' item's unit symbol; a quantity without a unit is a count.
    ''' </summary>
    Private Function GetValueHolderValue(ByVal item As CellItems.CellItem) As Object
        Select Case item.Unit
            Case "M" : Return "LengthValue"
            Case "M2" : Return "AreaValue"
            Case "KG" : Return "WeightValue"
            Case "MIN" : Return "TimeValue"
            Case Else : Return "CountValue"
        End Select
    End Function

    ''' <summary>
    ''' The placement matrix of a row, for the placed-rows pass (ExportPlacedRows), which runs only behind a hidden flag.
    ''' The cells it is read from are not told by the code: the matrix a row without placement gets.
    ''' </summary>
    Private Function GetMatrix4(ByVal row As Row) As Matrix4
        Return New Matrix4
    End Function

    ''' <summary>
    ''' Applies a placement to a row's exported line, for the placed-rows pass (ExportPlacedRows), which runs only behind a
    ''' hidden flag. What it writes is not told by the code: it writes nothing.
    ''' </summary>
    Private Sub TransformLine(ByVal target As Row, ByVal source As Row, ByVal placement As Matrix4, ByVal depth As Integer)
    End Sub

End Class
End Namespace
