' Reads a row's cells as boolean, logical or boolean-list values, plus one double-list accessor,
' on top of the class's general cell lookups TryGetCellValue and GetCellValue. Each public
' accessor has overloads for different ways of naming a column: a column object, a ColumnKey, an
' IdentityBase, an IdentityKey or a string source key. Every overload fetches the raw
' CellValueBase first and then passes it to a private helper that checks its runtime type.
' Try-style methods report success as a Boolean and write the result into a ByRef argument.
' Get-style methods return Nothing when the cell is absent or holds another type.
Imports System.Linq.Expressions
Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core.Decimator.Helpers
Imports Belritro.Simplebim.Developer.Core.Decimator.Helpers.Parsers
Imports Belritro.Simplebim.Developer.Core.Decimator.Helpers.Primitives
Imports Belritro.Simplebim.Developer.Core.Decimator.IFC
Imports Belritro.Simplebim.Developer.Core.Decimator.IFC.IFC
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues.Unitables
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Math.Persisters
Imports Infragistics.Win


Namespace DataModel.Helpers
Partial Public NotInheritable Class RowHelper

    ''' <summary>
    ''' A missing cell returns Nothing before any conversion is attempted. Otherwise
    ''' ConvertCellValueToDoubleValueList decides how the stored value becomes a DoubleValueList.
    ''' </summary>
    Public Function GetDoubleValueList(columnIdentitySourceKey As String) As DoubleValueList
        Dim cellValue As CellValueBase = GetCellValue(columnIdentitySourceKey)
        If cellValue Is Nothing Then
            Return Nothing
        End If

        Return ConvertCellValueToDoubleValueList(cellValue)
    End Function

    ''' <summary>
    ''' Assigns value only after TypeOf confirms a BooleanValue or a subclass, so the implicit
    ''' downcast cannot fail. For any other type, value keeps whatever the caller passed in and
    ''' False is returned.
    ''' </summary>
    Private Function CastCellValueOrFalseToBooleanValue(ByVal cellValue As CellValueBase, ByRef value As BooleanValue) As Boolean
        If TypeOf cellValue Is BooleanValue Then
            value = cellValue
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' AndAlso short-circuits, so the type check runs only when the cell lookup succeeded. On any
    ''' False result value is not reset, so callers must test the return value rather than expect
    ''' value to be Nothing. The overloads below repeat this with other key forms.
    ''' </summary>
    Public Function TryGetBooleanValue(column As ColumnBase, ByRef value As BooleanValue) As Boolean
        Dim cellValue As CellValueBase = Nothing
        Return TryGetCellValue(column, cellValue) AndAlso CastCellValueOrFalseToBooleanValue(cellValue, value)
    End Function

    Public Function TryGetBooleanValue(columnKey As ColumnKey, ByRef value As BooleanValue) As Boolean
        Dim cellValue As CellValueBase = Nothing
        Return TryGetCellValue(columnKey, cellValue) AndAlso CastCellValueOrFalseToBooleanValue(cellValue, value)
    End Function

    Public Function TryGetBooleanValue(columnIdentity As IdentityBase, ByRef value As BooleanValue) As Boolean
        Dim cellValue As CellValueBase = Nothing
        Return TryGetCellValue(columnIdentity, cellValue) AndAlso CastCellValueOrFalseToBooleanValue(cellValue, value)
    End Function

    Public Function TryGetBooleanValue(columnIdentityKey As IdentityKey, ByRef value As BooleanValue) As Boolean
        Dim cellValue As CellValueBase = Nothing
        Return TryGetCellValue(columnIdentityKey, cellValue) AndAlso CastCellValueOrFalseToBooleanValue(cellValue, value)
    End Function

    Public Function TryGetBooleanValue(columnIdentitySourceKey As String, ByRef value As BooleanValue) As Boolean
        Dim cellValue As CellValueBase = Nothing
        Return TryGetCellValue(columnIdentitySourceKey, cellValue) AndAlso CastCellValueOrFalseToBooleanValue(cellValue, value)
    End Function

    ''' <summary>
    ''' Same pattern as the boolean helper, but the TypeOf test accepts LogicalValue and its
    ''' subclasses only.
    ''' </summary>
    Private Function CastCellValueOrFalseToLogicalValue(ByVal cellValue As CellValueBase, ByRef value As LogicalValue) As Boolean
        If TypeOf cellValue Is LogicalValue Then
            value = cellValue
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Example: a column with no cell yields False with value untouched. A cell holding some other
    ''' CellValueBase type also yields False. A LogicalValue cell yields True and sets value.
    ''' </summary>
    Public Function TryGetLogicalValue(column As ColumnBase, ByRef value As LogicalValue) As Boolean
        Dim cellValue As CellValueBase = Nothing
        Return TryGetCellValue(column, cellValue) AndAlso CastCellValueOrFalseToLogicalValue(cellValue, value)
    End Function

    Public Function TryGetLogicalValue(columnKey As ColumnKey, ByRef value As LogicalValue) As Boolean
        Dim cellValue As CellValueBase = Nothing
        Return TryGetCellValue(columnKey, cellValue) AndAlso CastCellValueOrFalseToLogicalValue(cellValue, value)
    End Function

    Public Function TryGetLogicalValue(columnIdentity As IdentityBase, ByRef value As LogicalValue) As Boolean
        Dim cellValue As CellValueBase = Nothing
        Return TryGetCellValue(columnIdentity, cellValue) AndAlso CastCellValueOrFalseToLogicalValue(cellValue, value)
    End Function

    Public Function TryGetLogicalValue(columnIdentityKey As IdentityKey, ByRef value As LogicalValue) As Boolean
        Dim cellValue As CellValueBase = Nothing
        Return TryGetCellValue(columnIdentityKey, cellValue) AndAlso CastCellValueOrFalseToLogicalValue(cellValue, value)
    End Function

    Public Function TryGetLogicalValue(columnIdentitySourceKey As String, ByRef value As LogicalValue) As Boolean
        Dim cellValue As CellValueBase = Nothing
        Return TryGetCellValue(columnIdentitySourceKey, cellValue) AndAlso CastCellValueOrFalseToLogicalValue(cellValue, value)
    End Function

    ''' <summary>
    ''' Returns the cell as a BooleanValue, or Nothing for any other type; no exception is raised
    ''' here.
    ''' </summary>
    Private Function CastObjectOrThrowToBooleanValue(ByVal cellValue As CellValueBase) As BooleanValue
        If TypeOf cellValue Is BooleanValue Then
            Return cellValue
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Nothing comes back both when the row has no cell for the column and when the cell holds a
    ''' different type. Callers that must tell these cases apart need GetCellValue directly. The
    ''' other overloads differ only in how the column is identified.
    ''' </summary>
    Public Function GetBooleanValue(column As ColumnBase) As BooleanValue
        Dim cellValue As CellValueBase = GetCellValue(column)
        If cellValue Is Nothing Then
            Return Nothing
        End If

        Return CastObjectOrThrowToBooleanValue(cellValue)
    End Function

    Public Function GetBooleanValue(columnKey As ColumnKey) As BooleanValue
        Dim cellValue As CellValueBase = GetCellValue(columnKey)
        If cellValue Is Nothing Then
            Return Nothing
        End If

        Return CastObjectOrThrowToBooleanValue(cellValue)
    End Function

    Public Function GetBooleanValue(columnIdentity As IdentityBase) As BooleanValue
        Dim cellValue As CellValueBase = GetCellValue(columnIdentity)
        If cellValue Is Nothing Then
            Return Nothing
        End If

        Return CastObjectOrThrowToBooleanValue(cellValue)
    End Function

    Public Function GetBooleanValue(columnIdentityKey As IdentityKey) As BooleanValue
        Dim cellValue As CellValueBase = GetCellValue(columnIdentityKey)
        If cellValue Is Nothing Then
            Return Nothing
        End If

        Return CastObjectOrThrowToBooleanValue(cellValue)
    End Function

    Public Function GetBooleanValue(columnIdentitySourceKey As String) As BooleanValue
        Dim cellValue As CellValueBase = GetCellValue(columnIdentitySourceKey)
        If cellValue Is Nothing Then
            Return Nothing
        End If

        Return CastObjectOrThrowToBooleanValue(cellValue)
    End Function

    ''' <summary>
    ''' Only a cell stored as a BooleanValueList, or a subclass, passes this test. A single
    ''' BooleanValue cell makes the list accessors return False.
    ''' </summary>
    Private Function CastCellValueOrFailToBooleanValueList(ByVal cellValue As CellValueBase, ByRef value As BooleanValueList) As Boolean
        If TypeOf cellValue Is BooleanValueList Then
            value = cellValue
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Same short-circuit as TryGetBooleanValue: value is set only when the cell exists and holds a
    ''' BooleanValueList, and is left as passed in otherwise.
    ''' </summary>
    Public Function TryGetBooleanValueList(column As ColumnBase, ByRef value As BooleanValueList) As Boolean
        Dim cellValue As CellValueBase = Nothing

        Return TryGetCellValue(column, cellValue) AndAlso CastCellValueOrFailToBooleanValueList(cellValue, value)
    End Function

    ''' <summary>
    ''' Identical to the overload above except that the cell is located through a ColumnKey.
    ''' </summary>
    Public Function TryGetBooleanValueList(columnKey As ColumnKey, ByRef value As BooleanValueList) As Boolean
        Dim cellValue As CellValueBase = Nothing
        Return TryGetCellValue(columnKey, cellValue) AndAlso CastCellValueOrFailToBooleanValueList(cellValue, value)
    End Function

End Class
End Namespace
