Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.Utility

Namespace DataModel.Helpers
    Partial Public NotInheritable Class RowHelper

#Region "Private methods"

#End Region

#Region "Public methods"

#Region "Measure value"

        ''' <summary>
        ''' Gets the measure value of the cell of the row with the specified column.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey">The column's identity source key.</param>
        ''' <returns>The measure value of the cell of the row with the specified column identity source key.</returns>
        Public Function GetMeasureValue(ByVal columnIdentitySourceKey As String) As MeasureValue

            Dim cellValue As CellValueBase
            cellValue = GetCellValue(columnIdentitySourceKey)
            ' A missing cell returns Nothing before the cast is made.
            Return If(cellValue Is Nothing, Nothing, CastCellValueToMeasureValue(cellValue))
        End Function

#Region "Measure value list"

        ''' <summary>
        ''' Tries to get the measure value list of the cell value.
        ''' </summary>
        ''' <param name="cellValue">The cell value.</param>
        ''' <param name="value">The measure value list if the cell value is one.</param>
        ''' <returns>True if successful, False otherwise.</returns>
        Private Function TryGetMeasureValueList(ByVal cellValue As CellValueBase, ByRef value As MeasureValueList) As Boolean

            ' TypeOf is False for Nothing, so a Nothing cell value falls through to False without
            ' throwing.
            If TypeOf cellValue Is MeasureValueList Then
                value = DirectCast(cellValue, MeasureValueList)
                Return True
            End If

            ' On failure value is never assigned, so it keeps whatever the caller passed in.
            ' Callers must test the returned Boolean, not the out value.
            Return False
        End Function

        ''' <summary>
        ''' Tries to get the measure value list of the cell of the row with the specified column.
        ''' </summary>
        ''' <param name="column">The column.</param>
        ''' <param name="value">The measure value list of the cell of the row with the specified column.</param>
        ''' <returns>True if successful, False otherwise.</returns>
        Public Function TryGetMeasureValueList(ByVal column As ColumnBase, ByRef value As MeasureValueList) As Boolean

            ' Starts as Nothing so the variable is definitely assigned before it is passed ByRef
            ' to TryGetCellValue.
            Dim cellValue As CellValueBase = Nothing
            If TryGetCellValue(column, cellValue) Then
                ' Reached only when the lookup found a cell. The result can still be False when
                ' that cell holds another kind of value, so True means both that the cell exists
                ' and that it is a measure value list.
                Return TryGetMeasureValueList(cellValue, value)
            End If

            ' A failed lookup leaves value untouched, just as a cell of the wrong kind does.
            Return False
        End Function

        ''' <summary>
        ''' Tries to get the measure value list of the cell of the row with the specified column.
        ''' </summary>
        ''' <param name="columnKey">The column key.</param>
        ''' <param name="value">The measure value list of the cell of the row with the specified column.</param>
        ''' <returns>True if successful, False otherwise.</returns>
        Public Function TryGetMeasureValueList(ByVal columnKey As ColumnKey, ByRef value As MeasureValueList) As Boolean

            Dim cellValue As CellValueBase = Nothing
            If TryGetCellValue(columnKey, cellValue) Then
                Return TryGetMeasureValueList(cellValue, value)
            End If

            Return False
        End Function

        ''' <summary>
        ''' Tries to get the measure value list of the cell of the row with the specified column.
        ''' </summary>
        ''' <param name="columnIdentity">The column's identity.</param>
        ''' <param name="value">The measure value list of the cell of the row with the specified column.</param>
        ''' <returns>True if successful, False otherwise.</returns>
        Public Function TryGetMeasureValueList(ByVal columnIdentity As IdentityBase, ByRef value As MeasureValueList) As Boolean

            Dim cellValue As CellValueBase = Nothing
            If TryGetCellValue(columnIdentity, cellValue) Then
                Return TryGetMeasureValueList(cellValue, value)
            End If

            Return False
        End Function

        ''' <summary>
        ''' Tries to get the measure value list of the cell of the row with the specified column.
        ''' </summary>
        ''' <param name="columnIdentityKey">The column's identity key.</param>
        ''' <param name="value">The measure value list of the cell of the row with the specified column identity key.</param>
        ''' <returns>True if successful, False otherwise.</returns>
        Public Function TryGetMeasureValueList(ByVal columnIdentityKey As IdentityKey, ByRef value As MeasureValueList) As Boolean

            Dim cellValue As CellValueBase = Nothing
            If TryGetCellValue(columnIdentityKey, cellValue) Then
                Return TryGetMeasureValueList(cellValue, value)
            End If

            Return False
        End Function

        ''' <summary>
        ''' Tries to get the measure value list of the cell of the row with the specified column.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey">The column's identity source key.</param>
        ''' <param name="value">The measure value list of the cell of the row with the specified column identity source key.</param>
        ''' <returns>True if successful, False otherwise.</returns>
        Public Function TryGetMeasureValueList(ByVal columnIdentitySourceKey As String, ByRef value As MeasureValueList) As Boolean

            ' Only the way the cell is located differs from the other overloads. The type test
            ' after the lookup is the same.
            Dim cellValue As CellValueBase = Nothing

            If TryGetCellValue(columnIdentitySourceKey, cellValue) Then
                Return TryGetMeasureValueList(cellValue, value)
            End If

            Return False

        End Function

        ''' <summary>
        ''' Gets the measure value list of the cell value.
        ''' </summary>
        ''' <param name="cellValue">The cell value.</param>
        ''' <returns>The measure value list, or Nothing if the cell value is not one.</returns>
        Private Function GetMeasureValueList(ByVal cellValue As CellValueBase) As MeasureValueList

            ' TypeOf is False for Nothing, so a Nothing argument also ends in the Nothing return
            ' below.
            If TypeOf cellValue Is MeasureValueList Then
                Return DirectCast(cellValue, MeasureValueList)
            End If

            ' Nothing here means the cell holds another kind of value. That is the same result as
            ' for a missing cell, so callers cannot tell the two cases apart.
            Return Nothing
        End Function

        ''' <summary>
        ''' Gets the measure value list of the cell of the row with the specified column.
        ''' </summary>
        ''' <param name="column">The column.</param>
        ''' <returns>The measure value list of the cell of the row with the specified column.</returns>
        Public Function GetMeasureValueList(ByVal column As ColumnBase) As MeasureValueList

            Dim cellValue As CellValueBase
            cellValue = GetCellValue(column)
            ' The check skips the type test for a missing cell. In both the missing and the
            ' wrong-kind case the result is Nothing, so use TryGetMeasureValueList when the caller
            ' needs to know whether the call succeeded.
            Return If(cellValue Is Nothing, Nothing, GetMeasureValueList(cellValue))
        End Function

        ''' <summary>
        ''' Gets the measure value list of the cell of the row with the specified column.
        ''' </summary>
        ''' <param name="columnKey">The column key.</param>
        ''' <returns>The measure value list of the cell of the row with the specified column.</returns>
        Public Function GetMeasureValueList(ByVal columnKey As ColumnKey) As MeasureValueList

            Dim cellValue As CellValueBase
            cellValue = GetCellValue(columnKey)
            ' Same rule as the ColumnBase overload: Nothing for a missing cell and for a cell of
            ' another kind.
            Return If(cellValue Is Nothing, Nothing, GetMeasureValueList(cellValue))
        End Function

        ''' <summary>
        ''' Gets the measure value list of the cell of the row with the specified column.
        ''' </summary>
        ''' <param name="columnIdentity">The column's identity.</param>
        ''' <returns>The measure value list of the cell of the row with the specified group column identity.</returns>
        Public Function GetMeasureValueList(ByVal columnIdentity As IdentityBase) As MeasureValueList

            Dim cellValue As CellValueBase
            cellValue = GetCellValue(columnIdentity)
            Return If(cellValue Is Nothing, Nothing, GetMeasureValueList(cellValue))
        End Function

        ''' <summary>
        ''' Gets the measure value list of the cell of the row with the specified column.
        ''' </summary>
        ''' <param name="columnIdentityKey">The column's identity key.</param>
        ''' <returns>The measure value list of the cell of the row with the specified group column identity key.</returns>
        Public Function GetMeasureValueList(ByVal columnIdentityKey As IdentityKey) As MeasureValueList

            Dim cellValue As CellValueBase
            cellValue = GetCellValue(columnIdentityKey)
            Return If(cellValue Is Nothing, Nothing, GetMeasureValueList(cellValue))
        End Function

        ''' <summary>
        ''' Gets the measure value list of the cell of the row with the specified column.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey">The column's identity source key.</param>
        ''' <returns>The measure value list of the cell of the row with the specified column.</returns>
        Public Function GetMeasureValueList(ByVal columnIdentitySourceKey As String) As MeasureValueList

            Dim cellValue As CellValueBase
            cellValue = GetCellValue(columnIdentitySourceKey)
            ' The String overload takes the column's identity source key. A missing key and a
            ' non-list cell both give Nothing.
            Return If(cellValue Is Nothing, Nothing, GetMeasureValueList(cellValue))
        End Function

#End Region

#End Region

#End Region

#Region "Date value"

        ''' <summary>
        ''' Tries to get the date value of the cell value.
        ''' </summary>
        ''' <param name="cellValue">The cell value.</param>
        ''' <param name="value">The date value if the cell value is one.</param>
        ''' <returns>True if successful, False otherwise.</returns>
        Private Function TryGetDateValue(ByVal cellValue As CellValueBase, ByRef value As DateValue) As Boolean

            ' Same rule as TryGetMeasureValueList: a Nothing or non-date cell value returns False.
            If TypeOf cellValue Is DateValue Then
                value = DirectCast(cellValue, DateValue)
                Return True
            End If

            ' value is not reset on failure and keeps its incoming content.
            Return False
        End Function

        ''' <summary>
        ''' Tries to get the date value of the cell of the row with the specified column.
        ''' </summary>
        ''' <param name="column">The column.</param>
        ''' <param name="value">The date value of the cell of the row with the specified column.</param>
        ''' <returns>True if successful, False otherwise.</returns>
        Public Function TryGetDateValue(ByVal column As ColumnBase, ByRef value As DateValue) As Boolean

            ' Initialized so the ByRef argument is definitely assigned before the lookup.
            Dim cellValue As CellValueBase = Nothing
            If TryGetCellValue(column, cellValue) Then
                ' The cell value argument is typed CellValueBase, so this binds to the private
                ' type test, not back to a public lookup overload.
                Return TryGetDateValue(cellValue, value)
            End If

            ' The lookup failed, and value is left as the caller passed it.
            Return False
        End Function

        ''' <summary>
        ''' Tries to get the date value of the cell of the row with the specified column.
        ''' </summary>
        ''' <param name="columnKey">The column key.</param>
        ''' <param name="value">The date value of the cell of the row with the specified column.</param>
        ''' <returns>True if successful, False otherwise.</returns>
        Public Function TryGetDateValue(ByVal columnKey As ColumnKey, ByRef value As DateValue) As Boolean

            Dim cellValue As CellValueBase = Nothing
            If TryGetCellValue(columnKey, cellValue) Then
                Return TryGetDateValue(cellValue, value)
            End If

            Return False
        End Function

        ''' <summary>
        ''' Tries to get the date value of the cell of the row with the specified column identity.
        ''' </summary>
        ''' <param name="columnIdentity">The column's identity.</param>
        ''' <param name="value">The date value of the cell of the row with the specified column.</param>
        ''' <returns>True if successful, False otherwise.</returns>
        Public Function TryGetDateValue(ByVal columnIdentity As IdentityBase, ByRef value As DateValue) As Boolean

            Dim cellValue As CellValueBase = Nothing
            If TryGetCellValue(columnIdentity, cellValue) Then
                Return TryGetDateValue(cellValue, value)
            End If

            Return False
        End Function

        ''' <summary>
        ''' Tries to get the date value of the cell of the row with the specified column identity key.
        ''' </summary>
        ''' <param name="columnIdentityKey">The column's identity key.</param>
        ''' <param name="value">The date value of the cell of the row with the specified column.</param>
        ''' <returns>True if successful, False otherwise.</returns>
        Public Function TryGetDateValue(ByVal columnIdentityKey As IdentityKey, ByRef value As DateValue) As Boolean

            Dim cellValue As CellValueBase = Nothing
            If TryGetCellValue(columnIdentityKey, cellValue) Then
                Return TryGetDateValue(cellValue, value)
            End If

            Return False
        End Function

        ''' <summary>
        ''' Tries to get the date value of the cell of the row with the specified column identity source key.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey">The column's identity source key.</param>
        ''' <param name="value">The date value of the cell of the row with the specified column.</param>
        ''' <returns>True if successful, False otherwise.</returns>
        Public Function TryGetDateValue(ByVal columnIdentitySourceKey As String, ByRef value As DateValue) As Boolean

            Dim cellValue As CellValueBase = Nothing
            ' A True lookup is not enough. The cell must also be a DateValue for this to return
            ' True.
            If TryGetCellValue(columnIdentitySourceKey, cellValue) Then
                Return TryGetDateValue(cellValue, value)
            End If
            Return False
        End Function

        ''' <summary>
        ''' Gets the date value of the cell value.
        ''' </summary>
        ''' <param name="cellValue">The cell value.</param>
        ''' <returns>The date value, or Nothing if the cell value is not one.</returns>
        Private Function GetDateValue(ByVal cellValue As CellValueBase) As DateValue

            ' TypeOf is False for Nothing, so a Nothing argument returns Nothing.
            If TypeOf cellValue Is DateValue Then
                Return DirectCast(cellValue, DateValue)
            End If

            ' Returned for a cell of another kind. Callers see the same Nothing as for a missing
            ' cell.
            Return Nothing
        End Function

        ''' <summary>
        ''' Gets the date value of the cell of the row with the specified column.
        ''' </summary>
        ''' <param name="column">The column.</param>
        ''' <returns>The date value of the cell of the row with the specified column.</returns>
        Public Function GetDateValue(ByVal column As ColumnBase) As DateValue

            Dim cellValue As CellValueBase
            cellValue = GetCellValue(column)
            ' Nothing is returned both when the column has no cell and when the cell is not a
            ' date. Use TryGetDateValue to tell success from failure.
            Return If(cellValue Is Nothing, Nothing, GetDateValue(cellValue))
        End Function

        ''' <summary>
        ''' Gets the date value of the cell of the row with the specified column.
        ''' </summary>
        ''' <param name="columnKey">The column key.</param>
        ''' <returns>The date value of the cell of the row with the specified column.</returns>
        Public Function GetDateValue(ByVal columnKey As ColumnKey) As DateValue

            Dim cellValue As CellValueBase
            cellValue = GetCellValue(columnKey)
            ' Same rule as the ColumnBase overload: a missing cell and a non-date cell both give
            ' Nothing.
            Return If(cellValue Is Nothing, Nothing, GetDateValue(cellValue))
        End Function

#End Region

#Region "Numeric value"

#End Region

    End Class
End Namespace
