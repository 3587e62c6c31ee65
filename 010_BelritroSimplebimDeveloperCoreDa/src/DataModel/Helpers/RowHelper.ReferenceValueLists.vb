' Extends RowHelper with lookups that read one cell of the parent row and return it as a reference
' value or a ReferenceValueList, then follow such a list to the rows it points at. Each public
' overload differs only in how the column is named (ColumnBase, ColumnKey, IdentityBase,
' IdentityKey or a source key string) and forwards to the matching GetCellValue or
' TryGetCellValue. Get-style members return Nothing when the cell is absent or holds another kind
' of value. Try-style members return False in those cases and write their ByRef argument only on
' success. TryGetReferencedRows chains TryGetReferenceValueList with TryGetTableRows on the helper
' of the parent row's model.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query

Namespace DataModel.Helpers
Partial Public NotInheritable Class RowHelper

#Region " Reference value "
#Region " GetReferenceValue "
    ''' <summary>
    ''' An absent cell short-circuits to Nothing; otherwise turning the cell into a ReferenceValue
    ''' is left to _GetReferenceValue.
    ''' </summary>
    Public Function GetReferenceValue(ByVal columnIdentityKey As IdentityKey) As ReferenceValue
        Dim cell_value As CellValueBase = Me.GetCellValue(columnIdentityKey)
        If cell_value Is Nothing Then Return Nothing Else Return _GetReferenceValue(cell_value)
    End Function
    ''' <summary>
    ''' Same as the IdentityKey overload, but the column is found by its identity source key string.
    ''' </summary>
    Public Function GetReferenceValue(ByVal columnIdentitySourceKey As String) As ReferenceValue
        Dim cell_value As CellValueBase = Me.GetCellValue(columnIdentitySourceKey)
        If cell_value Is Nothing Then Return Nothing Else Return _GetReferenceValue(cell_value)
    End Function

#End Region
#Region " TryGetReferenceValue "
    ''' <summary>
    ''' All TryGetReferenceValueList overloads share this method. It succeeds only when the cell's
    ''' runtime type is ReferenceValueList. On a mismatch, value keeps whatever the caller passed
    ''' in, so callers must test the Boolean result rather than the variable.
    ''' </summary>
    Private Function _SetReferenceValueList(ByVal cellValue As CellValueBase, ByRef value As ReferenceValueList) As Boolean
        If TypeOf cellValue Is ReferenceValueList Then
            value = DirectCast(cellValue, ReferenceValueList)
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns False both when the row has no cell for the column and when the cell holds a
    ''' different value type; the caller cannot tell these apart from the result.
    ''' </summary>
    Public Function TryGetReferenceValueList(ByVal column As ColumnBase, ByRef value As ReferenceValueList) As Boolean
        Dim cell_value As CellValueBase = Nothing
        If Me.TryGetCellValue(column, cell_value) Then Return _SetReferenceValueList(cell_value, value) Else Return False
    End Function
#End Region
#End Region

#Region " ReferenceValueList "
#Region " GetReferenceValue "
    ''' <summary>
    ''' A type test is used rather than a bare DirectCast, so a cell of another value kind yields
    ''' Nothing instead of raising InvalidCastException.
    ''' </summary>
    Private Function _GetReferenceValueList(ByVal cellValue As CellValueBase) As ReferenceValueList
        If TypeOf cellValue Is ReferenceValueList Then Return DirectCast(cellValue, ReferenceValueList) Else Return Nothing
    End Function
    ''' <summary>
    ''' Nothing here means either that no cell exists for the column or that the cell is not a list.
    ''' The other Get overloads below follow the same rule.
    ''' </summary>
    Public Function GetReferenceValueList(ByVal column As ColumnBase) As ReferenceValueList
        Dim cell_value As CellValueBase = Me.GetCellValue(column)
        If cell_value Is Nothing Then Return Nothing Else Return _GetReferenceValueList(cell_value)
    End Function
    ''' <summary>
    ''' The only overload written as a block If, but it behaves exactly like its siblings.
    ''' </summary>
    Public Function GetReferenceValueList(columnKey As ColumnKey) As ReferenceValueList
        Dim cellValue As CellValueBase = Me.GetCellValue(columnKey)
        If cellValue IsNot Nothing Then
            Return _GetReferenceValueList(cellValue)
        End If
        Return Nothing
    End Function
    Public Function GetReferenceValueList(ByVal columnIdentity As IdentityBase) As ReferenceValueList
        Dim cell_value As CellValueBase = Me.GetCellValue(columnIdentity)
        If cell_value Is Nothing Then Return Nothing Else Return _GetReferenceValueList(cell_value)
    End Function
    Public Function GetReferenceValueList(ByVal columnIdentityKey As IdentityKey) As ReferenceValueList
        Dim cell_value As CellValueBase = Me.GetCellValue(columnIdentityKey)
        If cell_value Is Nothing Then Return Nothing Else Return _GetReferenceValueList(cell_value)
    End Function
    Public Function GetReferenceValueList(ByVal columnIdentitySourceKey As String) As ReferenceValueList
        Dim cell_value As CellValueBase = Me.GetCellValue(columnIdentitySourceKey)
        If cell_value Is Nothing Then Return Nothing Else Return _GetReferenceValueList(cell_value)
    End Function
#End Region

#Region " TryGetReferenceValue "
    ''' <summary>
    ''' The ColumnKey, IdentityBase, IdentityKey and string overloads mirror the ColumnBase version:
    ''' the cell is first fetched through TryGetCellValue, then checked by _SetReferenceValueList.
    ''' </summary>
    Public Function TryGetReferenceValueList(ByVal columnKey As ColumnKey, ByRef value As ReferenceValueList) As Boolean
        Dim cell_value As CellValueBase = Nothing
        If Me.TryGetCellValue(columnKey, cell_value) Then Return _SetReferenceValueList(cell_value, value) Else Return False
    End Function
    Public Function TryGetReferenceValueList(ByVal columnIdentity As IdentityBase, ByRef value As ReferenceValueList) As Boolean
        Dim cell_value As CellValueBase = Nothing
        If Me.TryGetCellValue(columnIdentity, cell_value) Then Return _SetReferenceValueList(cell_value, value) Else Return False
    End Function
    Public Function TryGetReferenceValueList(ByVal columnIdentityKey As IdentityKey, ByRef value As ReferenceValueList) As Boolean
        Dim cell_value As CellValueBase = Nothing
        If Me.TryGetCellValue(columnIdentityKey, cell_value) Then Return _SetReferenceValueList(cell_value, value) Else Return False
    End Function
    Public Function TryGetReferenceValueList(ByVal columnIdentitySourceKey As String, ByRef value As ReferenceValueList) As Boolean
        Dim cell_value As CellValueBase = Nothing
        If Me.TryGetCellValue(columnIdentitySourceKey, cell_value) Then Return _SetReferenceValueList(cell_value, value) Else Return False
    End Function
#End Region
#End Region

#Region " GetReferencedRow "
#Region " TryGetReferencedRows "
    ''' <summary>
    ''' Resolves in two stages: the cell must hold a ReferenceValueList, then the model helper must
    ''' map that list to table rows. If either stage fails, the result is False.
    ''' </summary>
    Public Function TryGetReferencedRows(ByVal column As ColumnBase, ByRef rows As RowCollection) As Boolean
        Dim reference_value_list As ReferenceValueList = Nothing
        If Me.TryGetReferenceValueList(column, reference_value_list) Then
            ' The rows are collected in a local scratch variable and copied into rows only after
            ' TryGetTableRows succeeds, so on a False result rows is left as the caller passed it.
            Dim scratch As RowCollection = Nothing
            ' _parentRow binds this helper to one row. Its Model supplies the helper that turns
            ' reference values into rows.
            If _parentRow.Model.Helper.TryGetTableRows(reference_value_list, scratch) Then
                rows = scratch
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Same two-stage lookup as the ColumnBase overload, with the column chosen by ColumnKey.
    ''' </summary>
    Public Function TryGetReferencedRows(columnKey As ColumnKey, ByRef rows As RowCollection) As Boolean
        Dim reference_value_list As ReferenceValueList = Nothing
        If Me.TryGetReferenceValueList(columnKey, reference_value_list) Then
            Dim scratch As RowCollection = Nothing
            If _parentRow.Model.Helper.TryGetTableRows(reference_value_list, scratch) Then
                rows = scratch
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Same two-stage lookup, with the column chosen by an IdentityBase.
    ''' </summary>
    Public Function TryGetReferencedRows(ByVal columnIdentity As IdentityBase, ByRef rows As RowCollection) As Boolean
        Dim reference_value_list As ReferenceValueList = Nothing
        If Me.TryGetReferenceValueList(columnIdentity, reference_value_list) Then
            Dim scratch As RowCollection = Nothing
            If _parentRow.Model.Helper.TryGetTableRows(reference_value_list, scratch) Then
                rows = scratch
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Same two-stage lookup, with the column chosen by an IdentityKey.
    ''' </summary>
    Public Function TryGetReferencedRows(ByVal columnIdentityKey As IdentityKey, ByRef rows As RowCollection) As Boolean
        Dim reference_value_list As ReferenceValueList = Nothing
        If Me.TryGetReferenceValueList(columnIdentityKey, reference_value_list) Then
            Dim scratch As RowCollection = Nothing
            If _parentRow.Model.Helper.TryGetTableRows(reference_value_list, scratch) Then
                rows = scratch
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Same two-stage lookup, with the column chosen by its identity source key string.
    ''' </summary>
    Public Function TryGetReferencedRows(ByVal columnIdentitySourceKey As String, ByRef rows As RowCollection) As Boolean
        Dim reference_value_list As ReferenceValueList = Nothing
        If Me.TryGetReferenceValueList(columnIdentitySourceKey, reference_value_list) Then
            Dim scratch As RowCollection = Nothing
            If _parentRow.Model.Helper.TryGetTableRows(reference_value_list, scratch) Then
                rows = scratch
                Return True
            End If
        End If
        Return False
    End Function

#End Region
#End Region

End Class
End Namespace
