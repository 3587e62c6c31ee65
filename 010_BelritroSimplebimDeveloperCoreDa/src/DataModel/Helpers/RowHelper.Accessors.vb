' Written for part 010 from the calls of RowHelper's pieces: the accessors RowHelper.vb's
' TryGetCellValue/GetString members read the row, table, columns and cells through (RowHelper.Repeat.vb
' reads the same members inline), and the two casts RowHelper.DoubleValues.vb/.ReferenceValueLists.vb call beside their siblings.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModel.Helpers

    Partial Public NotInheritable Class RowHelper

        Private Shared Function GetCells(row As Row) As RowCellCollection
            Return row.Cells
        End Function

        Private Shared Function GetCell(cells As RowCellCollection, columnKeyValue As Integer) As Cell
            Return cells(columnKeyValue)
        End Function

        Private Shared Function GetCellStatus(cell As Cell) As CellStatus
            Return cell.Status
        End Function

        Private Shared Function GetValueOfCell(cell As Cell) As CellValueBase
            Return cell.Value
        End Function

        Private Shared Function GetParentTable(row As Row) As Table
            Return row.Table
        End Function

        Private Shared Function GetColumns(table As Table) As TableColumnCollection
            Return table.Columns
        End Function

        Private Shared Function FindColumnByIdentityKey(columns As TableColumnCollection, identityKey As IdentityKey) As ColumnBase
            Return columns(identityKey)
        End Function

        Private Shared Function FindColumnBySourceKey(columns As TableColumnCollection, sourceKey As String) As ColumnBase
            Return columns(sourceKey)
        End Function

        Private Shared Function GetIdentityKey(identity As IdentityBase) As IdentityKey
            Return identity.Key
        End Function

        Private Shared Function GetColumnKey(column As ColumnBase) As ColumnKey
            Return column.Key
        End Function

        Private Shared Function GetColumnKeyValue(column As ColumnBase) As Integer
            Return column.KeyValue
        End Function

        ''' <summary>
        ''' The value as a StringValue, Nothing for a value of another type.
        ''' </summary>
        Private Shared Function ToStringValue(value As CellValueBase) As StringValue
            Return TryCast(value, StringValue)
        End Function

        ''' <summary>
        ''' The inner String, Nothing for Nothing.
        ''' </summary>
        Private Shared Function GetStringOf(value As StringValue) As String
            If value Is Nothing Then Return Nothing
            Return value.Value
        End Function

        ''' <summary>
        ''' Nothing when the value is not a ReferenceValue (as _GetReferenceValueList for lists).
        ''' </summary>
        Private Shared Function _GetReferenceValue(cellValue As CellValueBase) As ReferenceValue
            Return TryCast(cellValue, ReferenceValue)
        End Function

        ''' <summary>
        ''' True and value set when the cell holds a DoubleValue; otherwise False and value left as
        ''' it was (as ConvertCellValueToDoubleValueList for lists).
        ''' </summary>
        Private Shared Function ConvertCellValueToDoubleValue(cellValue As CellValueBase, ByRef value As DoubleValue) As Boolean
            If TypeOf cellValue Is DoubleValue Then
                value = DirectCast(cellValue, DoubleValue)
                Return True
            End If
            Return False
        End Function
    End Class
End Namespace
