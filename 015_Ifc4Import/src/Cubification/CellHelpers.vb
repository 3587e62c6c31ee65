' Turns attribute values of an instance into cells of a data-cube Row. BuildBooleanColumn reads
' one attribute through Interop.ListAccessor and turns its text into a boolean cell value. It then
' gets or creates the row's column through GetOrCreateAttributeColumn and stores the cell with
' AddCell. The other helpers are thin wrappers that each add one cell of a given value type to a
' row's cell collection.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace Cubification
Partial Friend Class CellHelpers

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
    Private Shared Function BuildBooleanColumn(ByVal row As Row, ByVal instance As Long, ByVal attributeName As String, ByVal flag As Boolean, ByVal model As Model, ByVal kind As ImportCaches.ClassificationKind) As ColumnBase
        Dim cellValue As CellValues.BooleanValue
        Dim column As ColumnBase
        Dim rawValue As Long = 0
        ' A zero result from GetAttribute means no value was read. The method then returns Nothing
        ' before any column or cell exists, so callers must accept a Nothing column.
        If Interop.ListAccessor.GetAttribute(instance, attributeName, 11, rawValue) = 0 Then Return Nothing
        ' Only text equal to the resource string gives True. Any other text, including an empty
        ' one, gives False.
        If ArrayInterop.ArrayMarshal.wwhvEBxYCt(rawValue) = ResourceStrings.StringTable.GetString(10908) Then
            cellValue = New CellValues.BooleanValue(True)
        Else
            cellValue = New CellValues.BooleanValue(False)
        End If
        ' The column is fetched or created only after a value was read, so a missing attribute
        ' leaves no empty column behind.
        column = GetOrCreateAttributeColumn(row, attributeName, CType(2, Columns.ColumnType), flag, model, kind)
        AddCell(row, column, cellValue)
        Return column
    End Function

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
    Private Shared Sub AddClassification(ByVal column As ColumnBase, ByVal kind As ImportCaches.ClassificationKind)
        If column IsNot Nothing Then
            ' A Nothing column is skipped, so the Nothing returned by BuildBooleanColumn for a
            ' missing attribute can be passed here directly.
            column.Classifications.Add(kind.MuAywt0Lc7())
        End If
    End Sub

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
    Private Shared Function AddCell(ByVal row As Row, ByVal column As ColumnBase, ByVal value As CellValueBase) As Cell
        Return row.Cells.AddUnsafe(column, value)
    End Function

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
    Private Shared Function AddLabeledCell(ByVal row As Row, ByVal column As ColumnBase, ByVal value As CellValueBase, ByVal label As String) As Cell
        ' The collection from GetRowCells is cast to RowCellCollection to reach the AddUnsafe
        ' overload that also takes a label.
        Return CType(GetRowCells(row), RowCellCollection).AddUnsafe(column, value, label)
    End Function

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
    Private Shared Function AddStringCell(ByVal row As Row, ByVal column As ColumnBase, ByVal value As String) As Cell
        ' The string goes through AddCellUnsafe on the row's cells, and its result is cast back to
        ' Cell.
        Return CType(AddCellUnsafe(row.Cells, column, value), Cell)
    End Function

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
    Private Shared Function AddIndexedCell(ByVal row As Row, ByVal column As ColumnBase, ByVal index As Integer) As Cell
        Return CType(AddStringCellAt(row.Cells, column, index), Cell)
    End Function

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
    Private Shared Function AddBoolCell(ByVal row As Row, ByVal column As ColumnBase, ByVal value As Boolean) As Cell
        ' Same call as AddCell, but the Boolean argument picks the AddUnsafe overload for that
        ' type. The following wrappers differ the same way only in value type.
        Return row.Cells.AddUnsafe(column, value)
    End Function

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
    Private Shared Function AddLogicalCell(ByVal row As Row, ByVal column As ColumnBase, ByVal value As LogicalType) As Cell
        Return row.Cells.AddUnsafe(column, value)
    End Function

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
    Private Shared Function AddIntCell(ByVal row As Row, ByVal column As ColumnBase, ByVal value As Integer) As Cell
        Return row.Cells.AddUnsafe(column, value)
    End Function

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
    Private Shared Function AddDoubleCell(ByVal row As Row, ByVal column As ColumnBase, ByVal value As Double) As Cell
        Return row.Cells.AddUnsafe(column, value)
    End Function

End Class
End Namespace
