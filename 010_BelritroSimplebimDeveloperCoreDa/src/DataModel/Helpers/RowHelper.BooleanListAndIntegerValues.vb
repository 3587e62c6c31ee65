' Typed read access to the cell values of a row, for boolean value lists and integer values. Each
' public overload takes the column in a different form (column object, column key, identity,
' identity key or source key string). It fetches the raw cell through the row's matching
' TryGetCellValue or GetCellValue overload, then checks the cell's runtime type. The Try variants
' report success as a Boolean and pass the typed cell back through a ByRef argument. The Get
' variants return the typed cell, or Nothing when the cell is absent or holds another kind of
' value.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModel.Helpers

    Partial Public NotInheritable Class RowHelper

#Region "Get CellValue handlers"

#Region "BooleanValueList"

        ''' <summary>
        ''' If the lookup by identity fails, the method returns False and never touches value, so
        ''' the caller's variable keeps what it held before the call. When a cell is found,
        ''' CastCellValueOrFailToBooleanValueList alone decides the result.
        ''' </summary>
        Public Function TryGetBooleanValueList(
                              ByVal columnIdentity As IdentityBase,
                              ByRef value As BooleanValueList) As Boolean
            Dim cell As CellValueBase = Nothing
            If TryGetCellValue(columnIdentity, cell) Then
                Return CastCellValueOrFailToBooleanValueList(cell, value)
            End If
            Return False
        End Function
        ''' <summary>
        ''' Follows the same flow as the identity overload. Only the lookup key differs, here an
        ''' IdentityKey.
        ''' </summary>
        Public Function TryGetBooleanValueList(
                             ByVal columnIdentityKey As IdentityKey,
                             ByRef value As BooleanValueList) As Boolean
            Dim cell As CellValueBase = Nothing
            If TryGetCellValue(columnIdentityKey, cell) Then
                Return CastCellValueOrFailToBooleanValueList(cell, value)
            End If
            Return False
        End Function
        ''' <summary>
        ''' Follows the same flow again, resolving the column by its identity source key string.
        ''' </summary>
        Public Function TryGetBooleanValueList(
                             ByVal columnIdentitySourceKey As String,
                             ByRef value As BooleanValueList) As Boolean
            Dim cell As CellValueBase = Nothing
            If TryGetCellValue(columnIdentitySourceKey, cell) Then
                Return CastCellValueOrFailToBooleanValueList(cell, value)
            End If
            Return False
        End Function

        ''' <summary>
        ''' TypeOf returns False for Nothing and True for any subclass of BooleanValueList. A null
        ''' cell or a cell of another value kind therefore yields Nothing, and a derived list is
        ''' returned unchanged.
        ''' </summary>
        Private Function cast2BooleanList(a As CellValueBase) As BooleanValueList
            If TypeOf a Is BooleanValueList Then Return CType(a, BooleanValueList)
            Return Nothing
        End Function

        ''' <summary>
        ''' Every GetBooleanValueList overload returns Nothing both when the row has no cell for the
        ''' column and when the cell holds another kind of value. For example, a cell holding an
        ''' IntegerValue gives Nothing, so callers cannot tell the two cases apart from the result.
        ''' </summary>
        Public Function GetBooleanValueList(ByVal column As ColumnBase) As BooleanValueList
            Dim cell As CellValueBase = GetCellValue(column)
            ' The null check only skips the type test; cast2BooleanList would also return Nothing
            ' for a null cell.
            If cell IsNot Nothing Then Return cast2BooleanList(cell)
            Return Nothing
        End Function

        Public Function GetBooleanValueList(ByVal columnKey As ColumnKey) As BooleanValueList
            Dim cell As CellValueBase
            cell = GetCellValue(columnKey)
            If cell IsNot Nothing Then
                Return cast2BooleanList(cell)
            End If
            Return Nothing
        End Function
        Public Function GetBooleanValueList(ByVal columnIdentity As IdentityBase) As BooleanValueList
            Dim cell As CellValueBase
            cell = GetCellValue(columnIdentity)
            If cell IsNot Nothing Then Return cast2BooleanList(cell)
            Return Nothing
        End Function
        Public Function GetBooleanValueList(ByVal columnIdentityKey As IdentityKey) As BooleanValueList
            Dim cell As CellValueBase
            cell = GetCellValue(columnIdentityKey)
            If cell IsNot Nothing Then Return cast2BooleanList(cell)
            Return Nothing
        End Function
        Public Function GetBooleanValueList(ByVal columnIdentitySourceKey As String) As BooleanValueList
            Dim cell As CellValueBase = GetCellValue(columnIdentitySourceKey)
            If cell IsNot Nothing Then Return cast2BooleanList(cell)
            Return Nothing
        End Function


#End Region

#Region "IntegerValue"
        ''' <summary>
        ''' isTransferred is False when the lookup fails or the cell is not an IntegerValue. In both
        ''' cases value is not assigned, so it keeps whatever the caller passed in. Callers should
        ''' check the returned Boolean rather than test value for Nothing.
        ''' </summary>
        Public Function TryGetIntegerValue(ByVal column As ColumnBase, ByRef value As IntegerValue) As Boolean
            Dim isTransferred As Boolean
            Dim cell As CellValueBase = Nothing
            If TryGetCellValue(column, cell) Then
                isTransferred = cast2IntegerCellValue(cell, value)
            Else
                isTransferred = False
            End If
            Return isTransferred
        End Function
        ''' <summary>
        ''' Follows the same flow as the column overload, resolving the cell by ColumnKey.
        ''' </summary>
        Public Function TryGetIntegerValue(ByVal columnKey As ColumnKey, ByRef value As IntegerValue) As Boolean
            Dim isTransferred As Boolean
            Dim cell As CellValueBase = Nothing
            If TryGetCellValue(columnKey, cell) Then
                isTransferred = cast2IntegerCellValue(cell, value)
            Else
                isTransferred = False
            End If
            Return isTransferred
        End Function
        ''' <summary>
        ''' Follows the same flow, resolving the cell by identity.
        ''' </summary>
        Public Function TryGetIntegerValue(ByVal columnIdentity As IdentityBase, ByRef value As IntegerValue) As Boolean
            Dim isTransferred As Boolean
            Dim cell As CellValueBase = Nothing
            If TryGetCellValue(columnIdentity, cell) Then
                isTransferred = cast2IntegerCellValue(cell, value)
            Else
                isTransferred = False
            End If
            Return isTransferred
        End Function
        ''' <summary>
        ''' Follows the same flow, resolving the cell by IdentityKey.
        ''' </summary>
        Public Function TryGetIntegerValue(ByVal columnIdentityKey As IdentityKey, ByRef value As IntegerValue) As Boolean
            Dim isTransferred As Boolean
            Dim cell As CellValueBase = Nothing
            If TryGetCellValue(columnIdentityKey, cell) Then
                isTransferred = cast2IntegerCellValue(cell, value)
            Else
                isTransferred = False
            End If
            Return isTransferred
        End Function
        ''' <summary>
        ''' Follows the same flow, resolving the cell by identity source key string.
        ''' </summary>
        Public Function TryGetIntegerValue(ByVal columnIdentitySourceKey As String, ByRef value As IntegerValue) As Boolean
            Dim isTransferred As Boolean
            Dim cell As CellValueBase = Nothing
            If TryGetCellValue(columnIdentitySourceKey, cell) Then
                isTransferred = cast2IntegerCellValue(cell, value)
            Else
                isTransferred = False
            End If
            Return isTransferred
        End Function

        ''' <summary>
        ''' Serves the Get variants. It is an overload distinguished from the ByRef version only by
        ''' its parameter list. It returns Nothing for a null cell or a non-integer cell.
        ''' </summary>
        Private Function cast2IntegerCellValue(a As CellValueBase) As IntegerValue
            If TypeOf a Is IntegerValue Then Return CType(a, IntegerValue)
            Return Nothing
        End Function

        ''' <summary>
        ''' Serves the Try variants. value is assigned only when the cell is an IntegerValue (or a
        ''' subclass), and the Boolean result reports whether that happened. A null cell fails the
        ''' TypeOf test and returns False.
        ''' </summary>
        Private Function cast2IntegerCellValue(ByVal cell As CellValueBase, ByRef value As IntegerValue) As Boolean
            If TypeOf cell Is IntegerValue Then
                value = CType(cell, IntegerValue)
            Else
                Return False
            End If
            Return True
        End Function


        ''' <summary>
        ''' Returns the cell as an IntegerValue. A missing cell and a cell of another type both give
        ''' Nothing; for example, a BooleanValueList cell yields Nothing.
        ''' </summary>
        Public Function GetIntegerValue(ByVal column As ColumnBase) As IntegerValue
            Dim cell As CellValueBase = GetCellValue(column)
            If cell IsNot Nothing Then
                Return cast2IntegerCellValue(cell)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Follows the same flow as the column overload, keyed by ColumnKey.
        ''' </summary>
        Public Function GetIntegerValue(ByVal columnKey As ColumnKey) As IntegerValue
            Dim cell As CellValueBase
            cell = GetCellValue(columnKey)
            If cell IsNot Nothing Then
                Return cast2IntegerCellValue(cell)
            End If
            Return Nothing
        End Function
        ''' <summary>
        ''' Follows the same flow, keyed by identity.
        ''' </summary>
        Public Function GetIntegerValue(ByVal columnIdentity As IdentityBase) As IntegerValue
            Dim cell As CellValueBase
            cell = GetCellValue(columnIdentity)
            If cell IsNot Nothing Then
                Return cast2IntegerCellValue(cell)
            End If
            Return Nothing
        End Function
        ''' <summary>
        ''' Follows the same flow, keyed by IdentityKey.
        ''' </summary>
        Public Function GetIntegerValue(ByVal columnIdentityKey As IdentityKey) As IntegerValue
            Dim cell As CellValueBase
            cell = GetCellValue(columnIdentityKey)
            If cell IsNot Nothing Then
                Return cast2IntegerCellValue(cell)
            End If
            Return Nothing
        End Function
        ''' <summary>
        ''' Follows the same flow, keyed by identity source key string.
        ''' </summary>
        Public Function GetIntegerValue(ByVal columnIdentitySourceKey As String) As IntegerValue
            Dim cell As CellValueBase
            cell = GetCellValue(columnIdentitySourceKey)
            If cell IsNot Nothing Then
                Return cast2IntegerCellValue(cell)
            End If
            Return Nothing
        End Function

#End Region

#Region "IntegerValueList"

        ''' <summary>
        ''' Uses the same ByRef pattern as the integer helper, for IntegerValueList cells. value is
        ''' set only on a type match, and False leaves the caller's variable as it was.
        ''' </summary>
        Private Function cast2integerValueList(ByVal cell As CellValueBase, ByRef value As IntegerValueList) As Boolean
            If TypeOf cell Is IntegerValueList Then
                value = CType(cell, IntegerValueList)
            Else
                Return False
            End If
            Return True
        End Function
#End Region

#End Region

    End Class
End Namespace
