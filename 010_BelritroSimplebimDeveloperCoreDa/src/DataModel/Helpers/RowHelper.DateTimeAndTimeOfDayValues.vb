' Typed accessors on RowHelper read one cell of a row as a date, date-time or time-of-day value.
' Each public overload finds the cell through a GetCellValue or TryGetCellValue overload, keyed by
' a column object, column key, identity, identity key or identity source key string. It then
' passes the cell to a helper that narrows it to the wanted cell type. Get forms return Nothing
' when the cell is missing or holds another type. TryGet forms return False in those cases and
' assign the ByRef output only on success.
Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.PropertySets
Imports Belritro.Simplebim.Developer.Core.DataCube.Utilities
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers.RowHelper.MultiColumnGrouper
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues

Namespace DataModel.Helpers
    Partial Public NotInheritable Class RowHelper

#Region "DateValue"


#Region "Property Identity - DateValue"

        ''' <summary>
        ''' Finds the cell by column identity. A missing cell returns Nothing at once, so the
        ''' GetDateValue overload that takes a CellValueBase is only reached with a found cell.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function GetDateValue(ByVal columnIdentity As Identification.IdentityBase) As DateValue
            Dim cellValue As CellValueBase = GetCellValue(columnIdentity)
            If cellValue Is Nothing Then Return Nothing

            Return GetDateValue(cellValue)
        End Function

        ''' <summary>
        ''' Same lookup as the identity overload, but resolved through an IdentityKey. A missing
        ''' cell gives Nothing.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function GetDateValue(ByVal columnIdentityKey As IdentityKey) As DateValue
            Dim cellValue As CellValueBase = GetCellValue(columnIdentityKey)
            If cellValue Is Nothing Then Return Nothing

            Return GetDateValue(cellValue)
        End Function

        ''' <summary>
        ''' Resolves the cell from the identity source key string. As with the other date overloads,
        ''' a missing cell gives Nothing before the cell-value overload is called.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function GetDateValue(ByVal columnIdentitySourceKey As String) As DateValue
            Dim cellValue As CellValueBase = GetCellValue(columnIdentitySourceKey)
            If cellValue Is Nothing Then Return Nothing

            Return GetDateValue(cellValue)
        End Function
#End Region

#End Region

#Region "DateTimeValue"

#Region "Property Identity - DateTimeValue"

        ''' <summary>
        ''' TryCast yields Nothing both for a Nothing cell and for a cell of another type, so one
        ''' check covers both. Value is written only when True is returned, so whatever the caller
        ''' held in it before survives a False result.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)> Private Function MyTryGetDateTimeValue(cellValue As CellValueBase, ByRef value As DateTimeValue) As Boolean
            Dim typedValue As DateTimeValue = TryCast(cellValue, DateTimeValue)

            If typedValue Is Nothing Then Return False
            value = typedValue

            Return True
        End Function
        ''' <summary>
        ''' Fails at two stages. It returns False when TryGetCellValue finds no cell for the column,
        ''' and False again when the cell found is not a DateTimeValue. For example, a column whose
        ''' cell holds a TimeOfDayValue gives False even though the cell exists.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function TryGetDateTimeValue(ByVal column As ColumnBase, ByRef value As DateTimeValue) As Boolean
            Dim cellValue As CellValueBase = Nothing
            If Not TryGetCellValue(column, cellValue) Then Return False

            Return MyTryGetDateTimeValue(cellValue, value)
        End Function

        ''' <summary>
        ''' Same two-stage check as the ColumnBase overload, with the cell located by ColumnKey.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function TryGetDateTimeValue(ByVal columnKey As ColumnKey, ByRef value As DateTimeValue) As Boolean
            Dim cellValue As CellValueBase = Nothing
            If Not TryGetCellValue(columnKey, cellValue) Then Return False

            Return MyTryGetDateTimeValue(cellValue, value)
        End Function

        ''' <summary>
        ''' Same two-stage check, with the cell located by column identity.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function TryGetDateTimeValue(ByVal columnIdentity As Identification.IdentityBase, ByRef value As DateTimeValue) As Boolean
            Dim cellValue As CellValueBase = Nothing
            If Not TryGetCellValue(columnIdentity, cellValue) Then Return False

            Return MyTryGetDateTimeValue(cellValue, value)
        End Function

        ''' <summary>
        ''' Same two-stage check, with the cell located by IdentityKey.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function TryGetDateTimeValue(ByVal columnIdentityKey As IdentityKey, ByRef value As DateTimeValue) As Boolean
            Dim cellValue As CellValueBase = Nothing
            If Not TryGetCellValue(columnIdentityKey, cellValue) Then Return False

            Return MyTryGetDateTimeValue(cellValue, value)
        End Function

        ''' <summary>
        ''' Same two-stage check, with the cell located by identity source key string.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function TryGetDateTimeValue(ByVal columnIdentitySourceKey As String, ByRef value As DateTimeValue) As Boolean
            Dim cellValue As CellValueBase = Nothing
            If Not TryGetCellValue(columnIdentitySourceKey, cellValue) Then Return False

            Return MyTryGetDateTimeValue(cellValue, value)
        End Function

        ''' <summary>
        ''' TypeOf ... Is is False for Nothing, so a Nothing input falls through to return Nothing.
        ''' The DirectCast cannot throw because the type test has already passed.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)> Private Function MyGetDateTimeValue(cellValue As CellValueBase) As DateTimeValue
            If TypeOf cellValue Is DateTimeValue Then Return DirectCast(cellValue, DateTimeValue)

            Return Nothing
        End Function


        ''' <summary>
        ''' The Nothing check comes before the helper, matching the other accessors. A missing cell
        ''' and a cell of another type both end as Nothing, so the result alone does not tell the
        ''' caller which case occurred.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function GetDateTimeValue(ByVal column As ColumnBase) As DateTimeValue
            Dim cellValue As CellValueBase = GetCellValue(column)
            If cellValue Is Nothing Then Return Nothing

            Return MyGetDateTimeValue(cellValue)
        End Function

        ''' <summary>
        ''' Same as the ColumnBase overload, with the cell looked up by ColumnKey. Missing or
        ''' wrongly typed cells give Nothing.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function GetDateTimeValue(ByVal columnKey As ColumnKey) As DateTimeValue
            Dim cellValue As CellValueBase = GetCellValue(columnKey)
            If cellValue Is Nothing Then Return Nothing

            Return MyGetDateTimeValue(cellValue)
        End Function

        ''' <summary>
        ''' Same as the ColumnBase overload, with the cell looked up by column identity.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function GetDateTimeValue(ByVal columnIdentity As Identification.IdentityBase) As DateTimeValue
            Dim cellValue As CellValueBase = GetCellValue(columnIdentity)
            If cellValue Is Nothing Then Return Nothing

            Return MyGetDateTimeValue(cellValue)
        End Function

        ''' <summary>
        ''' Same as the ColumnBase overload, with the cell looked up by IdentityKey.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function GetDateTimeValue(ByVal columnIdentityKey As IdentityKey) As DateTimeValue
            Dim cellValue As CellValueBase = GetCellValue(columnIdentityKey)
            If cellValue Is Nothing Then Return Nothing

            Return MyGetDateTimeValue(cellValue)
        End Function

        ''' <summary>
        ''' Same as the ColumnBase overload, with the cell looked up by identity source key string.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function GetDateTimeValue(ByVal columnIdentitySourceKey As String) As DateTimeValue
            Dim cellValue As CellValueBase = GetCellValue(columnIdentitySourceKey)
            If cellValue Is Nothing Then Return Nothing

            Return MyGetDateTimeValue(cellValue)
        End Function


#End Region

#End Region

#Region "TimeOfDayValue"


#Region "Property - TimeOfDayValue"

        ''' <summary>
        ''' Same narrowing pattern as MyTryGetDateTimeValue. A Nothing cell or a cell of another
        ''' type leaves value unassigned and returns False.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Private Function MyTryGetTimeOfDayValue(cellValue As CellValueBase, ByRef value As TimeOfDayValue) As Boolean
            Dim typedValue As TimeOfDayValue = TryCast(cellValue, TimeOfDayValue)

            If typedValue Is Nothing Then Return False

            value = typedValue
            Return True
        End Function

        ''' <summary>
        ''' Returns False when the row has no cell for the column, or when the cell is not a
        ''' TimeOfDayValue. For example, a cell holding a DateTimeValue is rejected here, because no
        ''' conversion between the two cell types is attempted.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function TryGetTimeOfDayValue(ByVal column As ColumnBase, ByRef value As TimeOfDayValue) As Boolean
            Dim cellValue As CellValueBase = Nothing

            If Not TryGetCellValue(column, cellValue) Then
                Return False
            End If

            Return MyTryGetTimeOfDayValue(cellValue, value)
        End Function


        ''' <summary>
        ''' Same check as the ColumnBase overload, with the cell located by ColumnKey.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function TryGetTimeOfDayValue(ByVal columnKey As ColumnKey, ByRef value As TimeOfDayValue) As Boolean
            Dim cellValue As CellValueBase = Nothing

            If Not TryGetCellValue(columnKey, cellValue) Then
                Return False
            End If

            Return MyTryGetTimeOfDayValue(cellValue, value)
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function TryGetTimeOfDayValue(ByVal columnIdentity As Identification.IdentityBase, ByRef value As TimeOfDayValue) As Boolean
            Dim cellValue As CellValueBase = Nothing

            If Not TryGetCellValue(columnIdentity, cellValue) Then
                Return False
            End If


            Return MyTryGetTimeOfDayValue(cellValue, value)
        End Function

        ''' <summary>
        ''' Same check as the ColumnBase overload, with the cell located by IdentityKey.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function TryGetTimeOfDayValue(ByVal columnIdentityKey As IdentityKey, ByRef value As TimeOfDayValue) As Boolean
            Dim cellValue As CellValueBase = Nothing

            If Not TryGetCellValue(columnIdentityKey, cellValue) Then
                Return False
            End If

            Return MyTryGetTimeOfDayValue(cellValue, value)
        End Function

        ''' <summary>
        ''' Same check as the ColumnBase overload, with the cell located by identity source key
        ''' string.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function TryGetTimeOfDayValue(ByVal columnIdentitySourceKey As String, ByRef value As TimeOfDayValue) As Boolean
            Dim cellValue As CellValueBase = Nothing

            If Not TryGetCellValue(columnIdentitySourceKey, cellValue) Then
                Return False
            End If

            Return MyTryGetTimeOfDayValue(cellValue, value)
        End Function


        ''' <summary>
        ''' Returns the cell only when it is a TimeOfDayValue. Nothing and any other cell type give
        ''' Nothing, because TypeOf ... Is is False for both.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Private Function MyGetTimeOfDayValue(cellValue As CellValueBase) As TimeOfDayValue
            If TypeOf cellValue Is TimeOfDayValue Then Return DirectCast(cellValue, TimeOfDayValue)

            Return Nothing
        End Function


#End Region

#End Region
    End Class
End Namespace
