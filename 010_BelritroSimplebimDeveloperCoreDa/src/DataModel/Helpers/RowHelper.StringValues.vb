Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Infragistics.Win.UltraWinCalcManager
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataFrame

Namespace DataModel.Helpers
    Partial Public NotInheritable Class RowHelper

#Region "String"

        ''' <summary>
        ''' Trys to get the string value of the cell at the columnIdentity location.
        ''' </summary>
        ''' <param name="columnIdentity">The identity of the column</param>
        ''' <param name="value">The string value</param>
        ''' <returns>True when the StringValue was found and converted</returns>
        ''' <remarks></remarks>
        Public Function TryGetStringValue(columnIdentity As IdentityBase, ByRef value As StringValue) As Boolean

            'local cell value.
            Dim cellValue As CellValueBase
            'try to get cell value.
            If Me.TryGetCellValue(columnIdentity, cellValue) Then
                ' When no cell is found, the function ends without a Return, so VB gives back
                ' False and value keeps whatever the caller passed in. Callers should test the
                ' result before reading value.
                Return Me.TryCastStringValue(cellValue, value)
            End If

        End Function


        ''' <summary>
        ''' Trys to get the string value of the cell at the columnIdentityKey location.
        ''' </summary>
        ''' <param name="columnIdentityKey">The identitykey of the column</param>
        ''' <param name="value">The string value</param>
        ''' <returns>True when the StringValue was found and converted</returns>
        ''' <remarks></remarks>
        Public Function TryGetStringValue(columnIdentityKey As IdentityKey, ByRef value As StringValue) As Boolean

            'local cell value.
            Dim cellValue As CellValueBase
            'try to get cell value.
            If Me.TryGetCellValue(columnIdentityKey, cellValue) Then
                ' This has the same fall-through as the identity overload. A missing cell gives
                ' False and leaves value as passed in, so a reused variable can still hold an
                ' earlier value.
                Return Me.TryCastStringValue(cellValue, value)
            End If

        End Function


        ''' <summary>
        ''' Trys to get the string value of the cell at the IdentityKey.SourceKey of the Column.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey">The string of sourcekey of the column</param>
        ''' <param name="value">The string value</param>
        ''' <returns>True when the StringValue was found and converted</returns>
        ''' <remarks></remarks>
        Public Function TryGetStringValue(columnIdentitySourceKey As String, ByRef value As StringValue) As Boolean

            'Local cell value
            Dim cellValue As CellValueBase
            'Try to get cell value
            If Me.TryGetCellValue(columnIdentitySourceKey, cellValue) Then
                ' If the lookup fails, this method writes nothing to value and returns False by
                ' default. Only the cell-value overload below decides the result for a found cell.
                Return Me.TryCastStringValue(cellValue, value)
            End If

        End Function


        ''' <summary>
        ''' Gets the StringValue of the given cell value.
        ''' </summary>
        ''' <param name="cellValueBase">The cell value</param>
        ''' <returns>The StringValue value, or Nothing when the cell value is not a StringValue</returns>
        ''' <remarks></remarks>
        Private Function GetStringValue(cellValueBase As CellValueBase) As StringValue

            'try to get the cellValue as StringValue.
            If TypeOf cellValueBase Is StringValue Then
                'return the value.
                Return CType(cellValueBase, StringValue)
            End If
            'return nothing.
            Return Nothing

        End Function


        ''' <summary>
        ''' Gets the StringValue at the columnIdentity.
        ''' </summary>
        ''' <param name="column">The column</param>
        ''' <returns>The string value</returns>
        ''' <remarks></remarks>
        Public Function GetStringValue(column As ColumnBase) As StringValue

            'local cell value.
            Dim cellValue As CellValueBase
            'get cell value.
            cellValue = Me.GetCellValue(column)
            'get string value.
            If cellValue IsNot Nothing Then
                ' A missing cell falls off the end and returns Nothing, the same as a cell of
                ' another type. A Nothing result does not say which case occurred.
                Return Me.GetStringValue(cellValue)
            End If

        End Function


        ''' <summary>
        ''' Gets the StringValue at the columnIdentityKey.
        ''' </summary>
        ''' <param name="columnKey">The column Key</param>
        ''' <returns>The StringValue value</returns>
        ''' <remarks></remarks>
        Public Function GetStringValue(columnKey As ColumnKey) As StringValue

            'local cell value.
            Dim cellValue As CellValueBase
            'get cell value.
            cellValue = Me.GetCellValue(columnKey)
            'get string value.
            If cellValue IsNot Nothing Then
                ' The private overload is chosen because cellValue is declared as CellValueBase.
                ' It returns Nothing for any cell that is neither a StringValue nor derived from
                ' it.
                Return Me.GetStringValue(cellValue)
            End If

        End Function


        ''' <summary>
        ''' Gets the StringValue at the columnIdentity.
        ''' </summary>
        ''' <param name="columnIdentity">The identity of the column</param>
        ''' <returns>The StringValue value</returns>
        ''' <remarks></remarks>
        Public Function GetStringValue(columnIdentity As IdentityBase) As StringValue

            'local cell value.
            Dim cellValue As CellValueBase

            'get cell value.
            cellValue = Me.GetCellValue(columnIdentity)

            'get string value.
            If cellValue IsNot Nothing Then
                ' The Nothing test here only skips the type check. The private overload would also
                ' return Nothing for a Nothing cell, so the result is the same either way.
                Return Me.GetStringValue(cellValue)
            End If

        End Function


        ''' <summary>
        ''' Gets the StringValue at the columnIdentityKey.
        ''' </summary>
        ''' <param name="columnIdentityKey">The identitykey of the column</param>
        ''' <returns>The StringValue value</returns>
        ''' <remarks></remarks>
        Public Function GetStringValue(columnIdentityKey As IdentityKey) As StringValue

            'local cell value.
            Dim cellValue As CellValueBase

            'get cell value.
            cellValue = Me.GetCellValue(columnIdentityKey)
            'get string value.
            If cellValue IsNot Nothing Then
                ' Callers get Nothing rather than an exception for an absent or differently typed
                ' cell, and must test the result before use.
                Return Me.GetStringValue(cellValue)
            End If

        End Function


        ''' <summary>
        ''' Gets the StringValue at the columnsrckey.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey">The column source key</param>
        ''' <returns>The StringValue value</returns>
        ''' <remarks></remarks>
        Public Function GetStringValue(columnIdentitySourceKey As String) As StringValue

            'local cell value.
            Dim cellValue As CellValueBase

            'get cell value.
            cellValue = Me.GetCellValue(columnIdentitySourceKey)
            'get string value
            If cellValue IsNot Nothing Then
                ' A String argument selects this source-key overload rather than a column or key
                ' lookup. A missing cell returns Nothing.
                Return Me.GetStringValue(cellValue)
            End If

        End Function

#End Region

#Region "StringValueList"


        ''' <summary>
        ''' Tries to get the StringValueList of the given cell value.
        ''' </summary>
        ''' <param name="cellValueBase">The cell value</param>
        ''' <param name="value">The StringValueList value</param>
        ''' <returns>True when the StringValueList was found and converted</returns>
        ''' <remarks></remarks>
        Private Function TryGetStringValueList(cellValueBase As CellValueBase, ByRef value As StringValueList) As Boolean

            'try to get the cellValue as StringValueList.
            If TypeOf cellValueBase Is StringValueList Then
                'set the value.
                value = CType(cellValueBase, StringValueList)
                'return true.
                Return True
            End If
            'return false.
            Return False

        End Function


        ''' <summary>
        ''' Trys to get the StringValueList of the cell at the column location.
        ''' </summary>
        ''' <param name="column">The column</param>
        ''' <param name="value">The StringValueList value</param>
        ''' <returns>True when the StringValueList was found and converted</returns>
        ''' <remarks></remarks>
        Public Function TryGetStringValueList(column As ColumnBase, ByRef value As StringValueList) As Boolean

            'local cell value.
            Dim cellValue As CellValueBase
            'try to get cell value.
            If Me.TryGetCellValue(column, cellValue) Then
                ' The type check only assigns value on a match. A cell holding another type
                ' therefore also returns False with value unchanged, the same as a missing cell.
                Return Me.TryGetStringValueList(cellValue, value)
            End If

        End Function


        ''' <summary>
        ''' Trys to get the StringValueList of the cell at the columnKey location.
        ''' </summary>
        ''' <param name="columnKey">The columnKey</param>
        ''' <param name="value">The StringValueList value</param>
        ''' <returns>True when the StringValueList was found and converted</returns>
        ''' <remarks></remarks>
        Public Function TryGetStringValueList(columnKey As ColumnKey, ByRef value As StringValueList) As Boolean

            'local cell value.
            Dim cellValue As CellValueBase
            'try to get cell value.
            If Me.TryGetCellValue(columnKey, cellValue) Then
                ' A False result can mean either that no cell exists under this key or that the
                ' cell holds another type. The two cases are not told apart.
                Return Me.TryGetStringValueList(cellValue, value)
            End If

        End Function


        ''' <summary>
        ''' Trys to get the StringValueList of the cell at the Identity location.
        ''' </summary>
        ''' <param name="columnIdentity">The identity of the column</param>
        ''' <param name="value">The StringValueList value</param>
        ''' <returns>True when the StringValueList was found and converted</returns>
        ''' <remarks></remarks>
        Public Function TryGetStringValueList(columnIdentity As IdentityBase, ByRef value As StringValueList) As Boolean

            'local cell value
            Dim cellValue As CellValueBase
            'try to get cell value
            If Me.TryGetCellValue(columnIdentity, cellValue) Then
                ' TypeOf also accepts classes derived from StringValueList, so a derived list type
                ' is returned through the base type and counts as found.
                Return Me.TryGetStringValueList(cellValue, value)
            End If

        End Function


        ''' <summary>
        ''' Try to get the StringValueList of the cell at the columnIdentityKey location.
        ''' </summary>
        ''' <param name="columnIdentityKey">The identityKey of the column</param>
        ''' <param name="value">The StringValueList value</param>
        ''' <returns>True when the StringValueList was found and converted</returns>
        ''' <remarks></remarks>
        Public Function TryGetStringValueList(columnIdentityKey As IdentityKey, ByRef value As StringValueList) As Boolean

            'local cell value.
            Dim cellValue As CellValueBase
            'try to get cell value.
            If Me.TryGetCellValue(columnIdentityKey, cellValue) Then
                ' The identity, identityKey and other overloads all end in the same private check.
                ' Only the lookup differs, so they apply the same type rule to the same cell.
                Return Me.TryGetStringValueList(cellValue, value)
            End If

        End Function


        ''' <summary>
        ''' Trys to get the StringValueList of the cell at the columnIdentitySourceKey location.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey">The source key of the identity of the column</param>
        ''' <param name="value">The StringValueList value</param>
        ''' <returns>True when the StringValueList was found and converted</returns>
        ''' <remarks></remarks>
        Public Function TryGetStringValueList(columnIdentitySourceKey As String, ByRef value As StringValueList) As Boolean

            'local cell value
            Dim cellValue As CellValueBase
            'try to get cell value.
            If Me.TryGetCellValue(columnIdentitySourceKey, cellValue) Then
                ' No exception is raised here for a missing column or a wrong type. Both paths
                ' return False, and value is written only on a type match.
                Return Me.TryGetStringValueList(cellValue, value)
            End If

        End Function


        ''' <summary>
        ''' Gets the StringValueList of the given cell value.
        ''' </summary>
        ''' <param name="cellValueBase">The cell value</param>
        ''' <returns>The StringValueList value, or Nothing when the cell value is not a StringValueList</returns>
        ''' <remarks></remarks>
        Private Function GetStringValueList(cellValueBase As CellValueBase) As StringValueList

            'try to get the cellValue as StringValueList.
            If TypeOf cellValueBase Is StringValueList Then
                'return the value.
                Return CType(cellValueBase, StringValueList)
            End If
            'return nothing.
            Return Nothing

        End Function


        ''' <summary>
        ''' Gets the StringValueList at the column.
        ''' </summary>
        ''' <param name="column">The column</param>
        ''' <returns>The StringValueList value</returns>
        ''' <remarks></remarks>
        Public Function GetStringValueList(column As ColumnBase) As StringValueList

            'local cell value.
            Dim cellValue As CellValueBase
            'get cell value.
            cellValue = Me.GetCellValue(column)
            'get StringValueList.
            If cellValue IsNot Nothing Then
                ' Nothing is returned both when no cell exists and when the cell is not a
                ' StringValueList.
                Return Me.GetStringValueList(cellValue)
            End If

        End Function


        ''' <summary>
        ''' Gets the StringValueList at the columnKey.
        ''' </summary>
        ''' <param name="columnKey">The column key</param>
        ''' <returns>The StringValueList value</returns>
        ''' <remarks></remarks>
        Public Function GetStringValueList(columnKey As ColumnKey) As StringValueList

            'local cell value.
            Dim cellValue As CellValueBase
            'get cell value.
            cellValue = Me.GetCellValue(columnKey)
            'get StringValueList.
            If cellValue IsNot Nothing Then
                ' When cellValue is Nothing, the function ends without a Return and VB supplies
                ' Nothing as the result.
                Return Me.GetStringValueList(cellValue)
            End If

        End Function


        ''' <summary>
        ''' Gets the StringValueList at the columnIdentity location
        ''' </summary>
        ''' <param name="columnIdentity">The identity of the column</param>
        ''' <returns>The StringValueList value</returns>
        ''' <remarks></remarks>
        Public Function GetStringValueList(columnIdentity As IdentityBase) As StringValueList

            'local cell value
            Dim cellValue As CellValueBase
            'get cell value.
            cellValue = Me.GetCellValue(columnIdentity)
            'get StringValueList.
            If cellValue IsNot Nothing Then
                ' A StringValue cell is not turned into a one-item list here. It gives Nothing,
                ' since only the StringValueList type check passes.
                Return Me.GetStringValueList(cellValue)
            End If

        End Function


        ''' <summary>
        ''' Gets the StringValueList at the columnIdentityKey.
        ''' </summary>
        ''' <param name="columnIdentityKey">The identitykey of the column</param>
        ''' <returns>The StringValueList value</returns>
        ''' <remarks></remarks>
        Public Function GetStringValueList(columnIdentityKey As IdentityKey) As StringValueList

            'local cell value.
            Dim cellValue As CellValueBase
            'get cell value.
            cellValue = Me.GetCellValue(columnIdentityKey)
            'get StringValueList.
            If cellValue IsNot Nothing Then
                ' The reverse also holds: GetStringValue gives Nothing for a list cell. A caller
                ' that accepts either shape must try both getters.
                Return Me.GetStringValueList(cellValue)
            End If

        End Function


        ''' <summary>
        ''' Gets the StringValueList at the columnSourceKey.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey">The value of the sourceKey of an identity of the column</param>
        ''' <returns>The StringValueList value</returns>
        ''' <remarks></remarks>
        Public Function GetStringValueList(columnIdentitySourceKey As String) As StringValueList

            'local cell value
            Dim cellValue As CellValueBase
            'get cell value.
            cellValue = Me.GetCellValue(columnIdentitySourceKey)
            'get StringValueList.
            If cellValue IsNot Nothing Then
                ' Absent and mismatched cells both return Nothing. This method raises no exception
                ' for an unknown source key.
                Return Me.GetStringValueList(cellValue)
            End If

        End Function


#End Region

#Region "Double"


        ''' <summary>
        ''' Tries to get the DoubleValue of the given cell value.
        ''' </summary>
        ''' <param name="cellValueBase">The cell value</param>
        ''' <param name="value">The DoubleValue value</param>
        ''' <returns>True when the DoubleValue was found and converted</returns>
        ''' <remarks></remarks>
        Private Function TryGetDoubleValue(cellValueBase As CellValueBase, ByRef value As DoubleValue) As Boolean

            'try to get the cellValue as doubleValue.
            If TypeOf cellValueBase Is DoubleValue Then
                'set the value.
                value = CType(cellValueBase, DoubleValue)
                'return true.
                Return True
            End If
            'return false.
            Return False


        End Function

#End Region

    End Class
End Namespace
