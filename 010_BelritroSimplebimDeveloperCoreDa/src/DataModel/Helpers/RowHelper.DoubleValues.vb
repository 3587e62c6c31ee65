' Gives typed read access to a row's cells that hold a DoubleValue or a DoubleValueList. Every
' public accessor first finds the cell through the row's general TryGetCellValue or GetCellValue
' lookup. The column can be named in several ways: a column object, a ColumnKey, an identity, an
' IdentityKey or an identity source key string. The result is then narrowed with a runtime type
' check. The TryGet forms report success as a Boolean and fill a ByRef value, while the Get forms
' return the typed value or Nothing. A cell of another type gives Nothing from the Get forms and
' False from TryGetDoubleValueList.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace DataModel.Helpers
Partial Public NotInheritable Class RowHelper

#Region "DoubleValue"

    ''' <summary>
    ''' Succeeds only when the column resolves to a cell and the two-argument
    ''' ConvertCellValueToDoubleValue then returns True. If the lookup fails, False comes back at
    ''' once and value is not assigned here.
    ''' </summary>
    Public Function TryGetDoubleValue(column As ColumnBase, ByRef value As DoubleValue) As Boolean

        Dim cellValue As CellValueBase = Nothing
        If TryGetCellValue(column, cellValue) Then
            Return ConvertCellValueToDoubleValue(cellValue, value)
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Same two-step path as the column overload. Only the lookup key differs, so a change to one
    ''' overload usually needs the same change in all five.
    ''' </summary>
    Public Function TryGetDoubleValue(columnKey As ColumnKey, ByRef value As DoubleValue) As Boolean

        Dim cellValue As CellValueBase = Nothing
        If TryGetCellValue(columnKey, cellValue) Then
            Return ConvertCellValueToDoubleValue(cellValue, value)
        Else
            Return False
        End If

    End Function

    Public Function TryGetDoubleValue(columnIdentity As IdentityBase, ByRef value As DoubleValue) As Boolean

        Dim cellValue As CellValueBase = Nothing
        If TryGetCellValue(columnIdentity, cellValue) Then
            Return ConvertCellValueToDoubleValue(cellValue, value)
        Else
            Return False
        End If

    End Function

    Public Function TryGetDoubleValue(columnIdentityKey As IdentityKey, ByRef value As DoubleValue) As Boolean

        Dim cellValue As CellValueBase = Nothing
        If TryGetCellValue(columnIdentityKey, cellValue) Then
            Return ConvertCellValueToDoubleValue(cellValue, value)
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Overload resolution picks the String form of TryGetCellValue, so the text is used as an
    ''' identity source key. The Me qualifier does not change which methods are called.
    ''' </summary>
    Public Function TryGetDoubleValue(columnIdentitySourceKey As String, ByRef value As DoubleValue) As Boolean

        Dim cellValue As CellValueBase = Nothing
        If Me.TryGetCellValue(columnIdentitySourceKey, cellValue) Then
            Return Me.ConvertCellValueToDoubleValue(cellValue, value)
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Casts only after a TypeOf check, so the CType cannot fail. A cell of any other type gives
    ''' Nothing instead of an exception. A Nothing argument also gives Nothing, because TypeOf on
    ''' Nothing is False.
    ''' </summary>
    Private Function ConvertCellValueToDoubleValue(a As CellValueBase) As DoubleValue
        Dim _DoubleValue As DoubleValue = Nothing
        If TypeOf a Is DoubleValue Then
            _DoubleValue = CType(a, DoubleValue)
        Else
            _DoubleValue = Nothing
        End If
        Return _DoubleValue
    End Function

    Public Function GetDoubleValue(column As ColumnBase) As DoubleValue

        Dim cellValue As CellValueBase = GetCellValue(column)

        ' Returns early when GetCellValue yields Nothing. The conversion would also give Nothing,
        ' so a caller cannot tell a missing cell from a cell of another type.
        If cellValue Is Nothing Then
            Return Nothing
        Else
            Return ConvertCellValueToDoubleValue(cellValue)
        End If

    End Function

    Public Function GetDoubleValue(columnKey As ColumnKey) As DoubleValue

        Dim cellValue As CellValueBase = GetCellValue(columnKey)
        If cellValue Is Nothing Then
            Return Nothing
        Else
            Return ConvertCellValueToDoubleValue(cellValue)
        End If

    End Function

    ''' <summary>
    ''' Same as the column overload, but the cell is found by column identity.
    ''' </summary>
    Public Function GetDoubleValue(columnIdentity As IdentityBase) As DoubleValue

        Dim cellValue As CellValueBase = GetCellValue(columnIdentity)
        If cellValue Is Nothing Then
            Return Nothing
        Else
            Return ConvertCellValueToDoubleValue(cellValue)
        End If

    End Function

    Public Function GetDoubleValue(columnIdentityKey As IdentityKey) As DoubleValue

        Dim cellValue As CellValueBase = GetCellValue(columnIdentityKey)
        If cellValue Is Nothing Then
            Return Nothing
        Else
            Return ConvertCellValueToDoubleValue(cellValue)
        End If

    End Function

    ''' <summary>
    ''' The string is passed to GetCellValue as an identity source key. As above, the result is
    ''' Nothing for both a missing cell and a non-double cell.
    ''' </summary>
    Public Function GetDoubleValue(columnIdentitySourceKey As String) As DoubleValue

        Dim cellValue As CellValueBase = GetCellValue(columnIdentitySourceKey)
        If cellValue Is Nothing Then
            Return Nothing
        Else
            Return ConvertCellValueToDoubleValue(cellValue)
        End If

    End Function

#End Region

#Region "DoubleValueList"

    ''' <summary>
    ''' On a DoubleValueList cell it stores the cell in b and returns True. Otherwise it returns
    ''' False and leaves b exactly as the caller passed it. For example, a caller that reuses a
    ''' variable keeps its earlier list after a False result.
    ''' </summary>
    Private Function ConvertCellValueToDoubleValueList(a As CellValueBase, ByRef b As DoubleValueList) As Boolean
        If TypeOf a Is DoubleValueList Then
            b = CType(a, DoubleValueList)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' False covers two cases: the column has no cell, or the cell holds something other than a
    ''' DoubleValueList. In neither case is value assigned.
    ''' </summary>
    Public Function TryGetDoubleValueList(column As ColumnBase, ByRef value As DoubleValueList) As Boolean

        Dim cellValue As CellValueBase = Nothing
        If TryGetCellValue(column, cellValue) Then
            Return ConvertCellValueToDoubleValueList(cellValue, value)
        Else
            Return False
        End If

    End Function

    Public Function TryGetDoubleValueList(columnKey As ColumnKey, ByRef value As DoubleValueList) As Boolean

        Dim cellValue As CellValueBase = Nothing
        If TryGetCellValue(columnKey, cellValue) Then
            Return ConvertCellValueToDoubleValueList(cellValue, value)
        Else
            Return False
        End If

    End Function

    Public Function TryGetDoubleValueList(columnIdentity As IdentityBase, ByRef value As DoubleValueList) As Boolean

        Dim cellValue As CellValueBase = Nothing
        If TryGetCellValue(columnIdentity, cellValue) Then
            Return ConvertCellValueToDoubleValueList(cellValue, value)
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Same lookup-then-narrow path, keyed by IdentityKey. The result is True only for a found cell
    ''' whose runtime type is DoubleValueList.
    ''' </summary>
    Public Function TryGetDoubleValueList(columnIdentityKey As IdentityKey, ByRef value As DoubleValueList) As Boolean

        Dim cellValue As CellValueBase = Nothing
        If TryGetCellValue(columnIdentityKey, cellValue) Then
            Return ConvertCellValueToDoubleValueList(cellValue, value)
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' The string is resolved by the String overload of TryGetCellValue before the list type check.
    ''' </summary>
    Public Function TryGetDoubleValueList(columnIdentitySourceKey As String, ByRef value As DoubleValueList) As Boolean

        Dim cellValue As CellValueBase = Nothing
        If TryGetCellValue(columnIdentitySourceKey, cellValue) Then
            Return ConvertCellValueToDoubleValueList(cellValue, value)
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Mirrors the single-value conversion. A Nothing argument or a cell of another type yields
    ''' Nothing, and a matching cell is returned through the cast.
    ''' </summary>
    Private Function ConvertCellValueToDoubleValueList(a As CellValueBase) As DoubleValueList
        Dim _DoubleValueList As DoubleValueList = Nothing
        If TypeOf a Is DoubleValueList Then
            _DoubleValueList = CType(a, DoubleValueList)
        Else
            _DoubleValueList = Nothing
        End If
        Return _DoubleValueList
    End Function

    ''' <summary>
    ''' Nothing means either no cell was found or the cell is not a DoubleValueList. Use
    ''' TryGetDoubleValueList when the Boolean result is needed.
    ''' </summary>
    Public Function GetDoubleValueList(column As ColumnBase) As DoubleValueList

        Dim cellValue As CellValueBase = GetCellValue(column)

        If cellValue Is Nothing Then
            Return Nothing
        Else
            Return ConvertCellValueToDoubleValueList(cellValue)
        End If

    End Function

    Public Function GetDoubleValueList(columnKey As ColumnKey) As DoubleValueList

        Dim cellValue As CellValueBase = GetCellValue(columnKey)
        If cellValue Is Nothing Then
            Return Nothing
        Else
            Return ConvertCellValueToDoubleValueList(cellValue)
        End If

    End Function

    Public Function GetDoubleValueList(columnIdentity As IdentityBase) As DoubleValueList

        Dim cellValue As CellValueBase = GetCellValue(columnIdentity)
        If cellValue Is Nothing Then
            Return Nothing
        Else
            Return ConvertCellValueToDoubleValueList(cellValue)
        End If

    End Function

    ''' <summary>
    ''' Finds the cell by IdentityKey. The Nothing check and the conversion together give Nothing in
    ''' every non-list case.
    ''' </summary>
    Public Function GetDoubleValueList(columnIdentityKey As IdentityKey) As DoubleValueList

        Dim cellValue As CellValueBase = GetCellValue(columnIdentityKey)
        If cellValue Is Nothing Then
            Return Nothing
        Else
            Return ConvertCellValueToDoubleValueList(cellValue)
        End If

    End Function

#End Region

End Class
End Namespace
