Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.Query


Namespace DataModel.Helpers
    ''' <summary>
    ''' Wraps one Row and reads its cells through five kinds of column designation: a ColumnBase, a
    ''' ColumnKey, an identity, an IdentityKey or a source-key string. Every typed getter funnels
    ''' into the Integer TryGetCellValue, so the rules written there hold for all of them. Those
    ''' rules are that the cell must be present and its status Available, and that out values are
    ''' left untouched on False. Bad arguments throw; a column or cell that cannot be found only
    ''' yields False or Nothing.
    ''' </summary>
    Public NotInheritable Class RowHelper
        ''' <summary>
        ''' The single row this helper reads and edits. It is set once by the constructor and
        ''' cleared by Dispose.
        ''' </summary>
        Private _parentRow As Row

        ''' <summary>
        ''' Friend, so only code in this assembly attaches a helper to a row. The row is stored as
        ''' given, with no Nothing check.
        ''' </summary>
        Friend Sub New(parentRow As Row)
            _parentRow = parentRow
        End Sub

#Region "Cell Access"

#Region "TryGetCellValue"
#Region "TryGetCellValue - CellValueBase"

        ''' <summary>
        ''' Tries to get the value of a cell in a specific column.
        ''' </summary>
        ''' <param name="column">Column that specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the value of the cell or nothing if the value will be undefined or no cell exists at the specified column.</param>
        ''' <returns>Returns True, if the cell exists and has a valid (or undefined) value; otherwise False.</returns>
        Public Function TryGetCellValue(column As ColumnBase, ByRef value As CellValueBase) As Boolean
            ' A Nothing column throws ArgumentNullException rather than returning False. The Get
            ' wrappers call this overload, so they throw for it too.
            If (column Is Nothing) Then Throw New ArgumentNullException(NameOf(column), ModelMessages.ArgumentNull_Column)
            ' Passes column.KeyValue straight to the Integer overload. This path therefore runs no
            ' ColumnKey IsValid check; the key taken from the column object is used as it is.
            Return Me.TryGetCellValue(column.KeyValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnKey">Key which specifies the column where the cell exists</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the value of the cell or nothing if the value will be undefined or no cell exists at the specified column.</param>
        ''' <returns>Returns True, if the cell exists and has a valid (or undefined) value; otherwise False.</returns>
        Public Function TryGetCellValue(columnKey As Identification.ColumnKey, ByRef value As CellValueBase) As Boolean
            ' An invalid key is a caller error and throws ArgumentException. A valid key whose
            ' cell is absent only makes the call return False.
            If (Not columnKey.IsValid) Then Throw New ArgumentException(ModelMessages.Argument_InvalidKey, NameOf(columnKey))
            ' columnKey.Value is the integer the row's Cells collection is indexed by.
            Return Me.TryGetCellValue(columnKey.Value, value)
        End Function

        ''' <summary>
        ''' Common end point for every overload and every typed getter in this class. It returns
        ''' True only when a cell exists at the key and its Status is Available. On False it never
        ''' writes value, so the caller's variable keeps whatever it held before; the Get wrappers
        ''' rely on setting it to Nothing first.
        ''' </summary>
        Friend Function TryGetCellValue(columnKeyValue As Integer, ByRef value As CellValueBase) As Boolean
            Dim cell As Cell

            ' Cells is indexed by the plain integer key value. A Nothing result means there is no
            ' cell for that column in this row, and the next line turns that into False.
            cell = _parentRow.Cells(columnKeyValue)
            If cell Is Nothing Then Return False
            ' A cell that exists but has any status other than Available counts as absent. Its
            ' stored value is never handed out, even if one is present.
            If cell.Status <> CellStatus.Available Then Return False

            ' cell.Value may be Nothing for an Available cell whose value is undefined. The method
            ' still returns True then, with value set to Nothing, so True does not guarantee a
            ' non-Nothing value. DirectCast throws InvalidCastException if Value holds an object
            ' that is not a CellValueBase.
            value = DirectCast(cell.Value, CellValueBase)
            Return True
        End Function

        ''' <summary>
        ''' Tries to get the value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentity">Identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the value of the cell or nothing if the value will be undefined or no cell exists at the specified column.</param>
        ''' <returns>Returns True, if the cell exists and has a valid (or undefined) value; otherwise False.</returns>
        Public Function TryGetCellValue(columnIdentity As Identification.IdentityBase, ByRef value As CellValueBase) As Boolean
            Dim column As ColumnBase

            ' Checked before the table lookup, so a Nothing identity fails with
            ' ArgumentNullException rather than a NullReferenceException on columnIdentity.Key.
            If (columnIdentity Is Nothing) Then Throw New ArgumentNullException(NameOf(columnIdentity), ModelMessages.ArgumentNull_ColumnIdentity)

            ' The column is looked up by the identity's key in this row's own table. An identity
            ' that table does not know gives Nothing, and so False rather than an exception.
            column = _parentRow.Table.Columns(columnIdentity.Key)
            If (column IsNot Nothing) Then
                ' Re-enters through the overload that takes column.Key, whereas the ColumnBase
                ' overload uses column.KeyValue.
                Return Me.TryGetCellValue(column.Key, value)
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Tries to get the value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentityKey">The key of the identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the value of the cell or nothing if the value will be undefined or no cell exists at the specified column.</param>
        ''' <returns>Returns True, if the cell exists and has a valid (or undefined) value; otherwise False.</returns>
        Public Function TryGetCellValue(columnIdentityKey As Identification.IdentityKey, ByRef value As CellValueBase) As Boolean
            Dim column As ColumnBase

            ' Only the key's validity is checked here. Whether any column carries that identity
            ' key is left to the table lookup below.
            If (Not columnIdentityKey.IsValid) Then Throw New ArgumentException(ModelMessages.Argument_InvalidKey, NameOf(columnIdentityKey))

            ' Columns is indexed directly by the IdentityKey. A miss gives Nothing and leads to
            ' False.
            column = _parentRow.Table.Columns(columnIdentityKey)
            If (column IsNot Nothing) Then
                Return Me.TryGetCellValue(column.Key, value)
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Tries to get the value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey">Source key of the identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the value of the cell or nothing if the value will be undefined or no cell exists at the specified column.</param>
        ''' <returns>Returns True, if the cell exists and has a valid (or undefined) value; otherwise False.</returns>
        Public Function TryGetCellValue(columnIdentitySourceKey As String, ByRef value As CellValueBase) As Boolean
            Dim column As ColumnBase

            ' Nothing and the empty string both throw ArgumentException, not
            ' ArgumentNullException. Any other string, including one of only spaces, goes on to
            ' the lookup.
            If String.IsNullOrEmpty(columnIdentitySourceKey) Then Throw New ArgumentException(ModelMessages.Argument_InvalidKey, NameOf(columnIdentitySourceKey))

            ' This is the same String indexer RemoveCell uses. A source key with no column gives
            ' False.
            column = _parentRow.Table.Columns(columnIdentitySourceKey)
            If (column IsNot Nothing) Then
                Return Me.TryGetCellValue(column.Key, value)
            Else
                Return False
            End If
        End Function
#End Region

#Region "GetCellValue - CellValueBase"

        ''' <summary>
        ''' Gets the value of a cell in a specific column.
        ''' </summary>
        ''' <param name="column">Column that specifies the cell</param>
        ''' <returns>Value of the cell or nothing if the value will be undefined or no cell exists at the specified column.</returns>
        Public Function GetCellValue(column As ColumnBase) As CellValueBase
            Dim value As CellValueBase

            ' TryGetCellValue writes value only on success. This explicit Nothing is therefore
            ' what comes back for a missing column, a missing cell or an unavailable cell.
            value = Nothing
            ' The Boolean result is dropped, so Nothing stands for a missing column, a missing or
            ' unavailable cell and an undefined value alike. Argument exceptions from the Try
            ' overload are not caught and still reach the caller.
            Me.TryGetCellValue(column, value)

            Return value
        End Function

        ''' <summary>
        ''' Gets the value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnKey">Key which specifies the column where the cell exists</param>
        ''' <returns>Value of the cell or nothing if the value will be undefined or no cell exists at the specified column.</returns>
        Public Function GetCellValue(columnKey As Identification.ColumnKey) As CellValueBase
            Dim value As CellValueBase

            ' Same contract as the ColumnBase form: Nothing on any lookup miss.
            value = Nothing
            ' An invalid ColumnKey still throws ArgumentException through this call.
            Me.TryGetCellValue(columnKey, value)

            Return value
        End Function

        ''' <summary>
        ''' Gets the value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentity">Identity of the column which specifies the cell</param>
        ''' <returns>Value of the cell or nothing if the value will be undefined or no cell exists at the specified column.</returns>
        Public Function GetCellValue(columnIdentity As Identification.IdentityBase) As CellValueBase
            Dim value As CellValueBase

            ' Starts as Nothing for the same reason as in the ColumnBase form.
            value = Nothing
            ' A Nothing identity still throws; an identity unknown to the table yields Nothing.
            Me.TryGetCellValue(columnIdentity, value)

            Return value
        End Function

        ''' <summary>
        ''' Gets the value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentityKey">The key of the identity of the column which specifies the cell</param>
        ''' <returns>Value of the cell or nothing if the value will be undefined or no cell exists at the specified column.</returns>
        Public Function GetCellValue(columnIdentityKey As Identification.IdentityKey) As CellValueBase
            Dim value As CellValueBase

            value = Nothing
            ' An invalid IdentityKey throws; an unknown but valid one yields Nothing.
            Me.TryGetCellValue(columnIdentityKey, value)

            Return value
        End Function

        ''' <summary>
        ''' Gets the value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey">Source key of the identity of the column which specifies the cell</param>
        ''' <returns>Value of the cell or nothing if the value will be undefined or no cell exists at the specified column.</returns>
        Public Function GetCellValue(columnIdentitySourceKey As String) As CellValueBase
            Dim value As CellValueBase

            value = Nothing
            ' A Nothing or empty source key throws ArgumentException even through this Get form.
            Me.TryGetCellValue(columnIdentitySourceKey, value)

            Return value
        End Function
#End Region

#End Region

#Region "String"
#Region "GetString"

        ''' <summary>
        ''' Shared tail of the GetString overloads. A value of any other type yields Nothing instead
        ''' of an exception, so a numeric cell read as text returns Nothing, not its text form.
        ''' </summary>
        Private Function GetString(value As CellValueBase) As String
            Dim stringValue As StringValue

            stringValue = TryCast(value, StringValue)
            ' TryCast also returns Nothing for a Nothing input, so an undefined value ends here
            ' too.
            If (stringValue Is Nothing) Then Return Nothing

            ' Returns the inner String, not the StringValue object. Use GetStringValue when the
            ' object itself is needed.
            Return stringValue.Value
        End Function

        ''' <summary>
        ''' Gets the string value of a cell in a specific column.
        ''' </summary>
        ''' <param name="column">Column that specifies the cell</param>
        ''' <returns>String value of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no string value.</returns>
        Public Function GetString([column] As ColumnBase) As String
            Dim value As CellValueBase

            value = Me.GetCellValue([column])
            ' Short-circuits missing, unavailable and undefined cells before the type test. The
            ' private GetString would return Nothing for them anyway.
            If (value Is Nothing) Then Return Nothing

            Return Me.GetString(value)
        End Function

        ''' <summary>
        ''' Gets the string value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnKey">Key which specifies the column where the cell exists</param>
        ''' <returns>String value of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no string value.</returns>
        Public Function GetString(columnKey As Identification.ColumnKey) As String
            Dim value As CellValueBase

            value = Me.GetCellValue(columnKey)
            ' Nothing here also covers a valid ColumnKey with no cell in this row.
            If (value Is Nothing) Then Return Nothing

            Return Me.GetString(value)
        End Function

        ''' <summary>
        ''' Gets the string value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentity">Identity of the column which specifies the cell</param>
        ''' <returns>String value of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no string value.</returns>
        Public Function GetString(columnIdentity As Identification.IdentityBase) As String
            Dim value As CellValueBase

            value = Me.GetCellValue(columnIdentity)
            ' Nothing here also covers an identity whose column is not in this row's table.
            If (value Is Nothing) Then Return Nothing

            Return Me.GetString(value)
        End Function

        ''' <summary>
        ''' Gets the string value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentityKey">The key of the identity of the column which specifies the cell</param>
        ''' <returns>String value of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no string value.</returns>
        Public Function GetString(columnIdentityKey As Identification.IdentityKey) As String
            Dim value As CellValueBase

            value = Me.GetCellValue(columnIdentityKey)
            ' Nothing here also covers a valid IdentityKey that no column of the table carries.
            If (value Is Nothing) Then Return Nothing

            Return Me.GetString(value)
        End Function

        ''' <summary>
        ''' Gets the string value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey">Source key of the identity of the column which specifies the cell</param>
        ''' <returns>String value of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no string value.</returns>
        Public Function GetString(columnIdentitySourceKey As String) As String
            Dim value As CellValueBase

            value = Me.GetCellValue(columnIdentitySourceKey)
            ' Nothing here also covers a source key that matches no column.
            If (value Is Nothing) Then Return Nothing

            Return Me.GetString(value)
        End Function
#End Region

#Region "TryGetString"

        ''' <summary>
        ''' Tries to get the string value of a cell in a specific column.
        ''' </summary>
        ''' <param name="column">Column that specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the string value of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no string value.</param>
        ''' <returns>Returns true, if the cell exists, has a valid (or undefined) value and contains a string value; otherwise false.</returns>
        Public Function TryGetString([column] As ColumnBase, ByRef value As String) As Boolean
            Dim stringValue As StringValue

            ' TryGetStringValue writes its ByRef only on success. On failure stringValue stays
            ' Nothing and the caller's value is left as it was.
            stringValue = Nothing
            'caution: cannot directly call TryGetString and bind "stringValue" to the ByRef parameter "value" due to necessary cast from StringValue to String
            If Me.TryGetStringValue([column], stringValue) = True Then
                ' Reached only when TryGetStringValue returned True. That happens only for a
                ' non-Nothing StringValue, so reading .Value cannot hit a Nothing reference here.
                value = stringValue.Value
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Tries to get the string value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnKey">Key which specifies the column where the cell exists</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the string value of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no string value.</param>
        ''' <returns>Returns true, if the cell exists, has a valid (or undefined) value and contains a string value; otherwise false.</returns>
        Public Function TryGetString(columnKey As Identification.ColumnKey, ByRef value As String) As Boolean
            Dim stringValue As StringValue

            ' Same pattern as the ColumnBase form: value is written only on success.
            stringValue = Nothing
            'caution: cannot directly call TryGetString and bind "stringValue" to the ByRef parameter "value" due to necessary cast from StringValue to String
            If Me.TryGetStringValue(columnKey, stringValue) = True Then
                ' stringValue is a non-Nothing StringValue whenever this line runs.
                value = stringValue.Value
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Tries to get the string value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentity">Identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the string value of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no string value.</param>
        ''' <returns>Returns true, if the cell exists, has a valid (or undefined) value and contains a string value; otherwise false.</returns>
        Public Function TryGetString(columnIdentity As Identification.IdentityBase, ByRef value As String) As Boolean
            Dim stringValue As StringValue

            ' Initialised for the same reason as in the other TryGetString forms.
            stringValue = Nothing
            'caution: cannot directly call TryGetString and bind "stringValue" to the ByRef parameter "value" due to necessary cast from StringValue to String
            If Me.TryGetStringValue(columnIdentity, stringValue) = True Then
                ' Only a StringValue reaches here; other value types already returned False.
                value = stringValue.Value
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Tries to get the string value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentityKey">The key of the identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the string value of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no string value.</param>
        ''' <returns>Returns true, if the cell exists, has a valid (or undefined) value and contains a string value; otherwise false.</returns>
        Public Function TryGetString(columnIdentityKey As Identification.IdentityKey, ByRef value As String) As Boolean
            Dim stringValue As StringValue

            ' Initialised because the Try call leaves its ByRef unwritten on failure.
            stringValue = Nothing
            'caution: cannot directly call TryGetString and bind "stringValue" to the ByRef parameter "value" due to necessary cast from StringValue to String
            If Me.TryGetStringValue(columnIdentityKey, stringValue) = True Then
                ' Reached only after a successful type match, so stringValue is set.
                value = stringValue.Value
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Tries to get the string value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey">Source key of the identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the string value of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no string value.</param>
        ''' <returns>Returns true, if the cell exists, has a valid (or undefined) value and contains a string value; otherwise false.</returns>
        Public Function TryGetString(columnIdentitySourceKey As String, ByRef value As String) As Boolean
            Dim stringValue As StringValue

            ' An empty or Nothing source key throws inside the Try call rather than returning
            ' False.
            stringValue = Nothing
            'caution: cannot directly call TryGetString and bind "stringValue" to the ByRef parameter "value" due to necessary cast from StringValue to String
            If Me.TryGetStringValue(columnIdentitySourceKey, stringValue) = True Then
                ' stringValue is guaranteed set when the Try call returned True.
                value = stringValue.Value
                Return True
            End If

            Return False
        End Function
#End Region

#Region "StringValue"
#Region "TryGetStringValue"

        ''' <summary>
        ''' Typed filter shared by the five public TryGetStringValue overloads. TypeOf ... Is is
        ''' False for Nothing, so an undefined value, which TryGetCellValue reports as True, ends as
        ''' False here. TypeOf also accepts subclasses of StringValue.
        ''' </summary>
        Private Function TryGetStringValue(value As CellValueBase, ByRef resultValue As StringValue) As Boolean
            If Not TypeOf value Is StringValue Then
                ' resultValue is not cleared on a mismatch, so a previous value in the caller's
                ' variable survives a False.
                Return False
            Else
                ' The cell's own value object is handed out, not a new one.
                resultValue = DirectCast(value, StringValue)
                Return True
            End If
        End Function

        ''' <summary>
        ''' Tries to get the string value of a cell in a specific column.
        ''' </summary>
        ''' <param name="column">Column that specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the string value object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no string value.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a string value; otherwise False.</returns>
        Public Function TryGetStringValue([column] As ColumnBase, ByRef value As StringValue) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' Argument errors from TryGetCellValue propagate as exceptions; only lookup misses and
            ' unavailable cells become False here.
            If Not Me.TryGetCellValue([column], cellValue) Then Return False

            ' Goes to the private filter above, the overload that takes a CellValueBase.
            Return TryGetStringValue(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the string value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnKey">Key which specifies the column where the cell exists</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the string value object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no string value.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a string value; otherwise False.</returns>
        Public Function TryGetStringValue(columnKey As Identification.ColumnKey, ByRef value As StringValue) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' An invalid ColumnKey throws before any cell is read.
            If Not Me.TryGetCellValue(columnKey, cellValue) Then Return False

            Return TryGetStringValue(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the string value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentity">Identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the string value object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no string value.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a string value; otherwise False.</returns>
        Public Function TryGetStringValue(columnIdentity As Identification.IdentityBase, ByRef value As StringValue) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' A Nothing identity throws; an identity without a column in this table returns False.
            If Not Me.TryGetCellValue(columnIdentity, cellValue) Then Return False

            Return TryGetStringValue(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the string value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentityKey">The key of the identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the string value object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no string value.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a string value; otherwise False.</returns>
        Public Function TryGetStringValue(columnIdentityKey As Identification.IdentityKey, ByRef value As StringValue) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' An invalid IdentityKey throws; an unknown valid one returns False.
            If Not Me.TryGetCellValue(columnIdentityKey, cellValue) Then Return False

            Return TryGetStringValue(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the string value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey">Source key of the identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the string value object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no string value.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a string value; otherwise False.</returns>
        Public Function TryGetStringValue(columnIdentitySourceKey As String, ByRef value As StringValue) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' A Nothing or empty source key throws ArgumentException; an unknown one returns
            ' False.
            If Not Me.TryGetCellValue(columnIdentitySourceKey, cellValue) Then Return False

            Return TryGetStringValue(cellValue, value)
        End Function
#End Region

#Region "GetStringValue"

        ''' <summary>
        ''' TryCast, so a cell of another type yields Nothing instead of an exception. Unlike
        ''' GetString, it returns the StringValue object itself.
        ''' </summary>
        Private Function GetStringValue(value As CellValueBase) As StringValue
            Return TryCast(value, StringValue)
        End Function

        ''' <summary>
        ''' Gets the string value of a cell in a specific column.
        ''' </summary>
        ''' <param name="column">Column that specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no string value.</returns>
        Public Function GetStringValue(column As ColumnBase) As StringValue
            Dim value As CellValueBase

            value = Me.GetCellValue(column)
            ' Missing column, missing or unavailable cell and undefined value all end here as
            ' Nothing.
            If (value Is Nothing) Then Return Nothing

            Return Me.GetStringValue(value)
        End Function

        ''' <summary>
        ''' Gets the string value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnKey">Key which specifies the column where the cell exists</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no string value.</returns>
        Public Function GetStringValue(columnKey As Identification.ColumnKey) As StringValue
            Dim value As CellValueBase

            value = Me.GetCellValue(columnKey)
            ' An invalid ColumnKey still throws through GetCellValue.
            If (value Is Nothing) Then Return Nothing

            Return Me.GetStringValue(value)
        End Function

        ''' <summary>
        ''' Gets the string value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentity">Identity of the column which specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no string value.</returns>
        Public Function GetStringValue(columnIdentity As Identification.IdentityBase) As StringValue
            Dim value As CellValueBase

            value = Me.GetCellValue(columnIdentity)
            ' A Nothing identity still throws through GetCellValue.
            If (value Is Nothing) Then Return Nothing

            Return Me.GetStringValue(value)
        End Function

        ''' <summary>
        ''' Gets the string value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentityKey">The key of the identity of the column which specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no string value.</returns>
        Public Function GetStringValue(columnIdentityKey As Identification.IdentityKey) As StringValue
            Dim value As CellValueBase

            value = Me.GetCellValue(columnIdentityKey)
            ' An invalid IdentityKey still throws through GetCellValue.
            If (value Is Nothing) Then Return Nothing

            Return Me.GetStringValue(value)
        End Function

        ''' <summary>
        ''' Gets the string value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey">Source key of the identity of the column which specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no string value.</returns>
        Public Function GetStringValue(columnIdentitySourceKey As String) As StringValue
            Dim value As CellValueBase

            value = Me.GetCellValue(columnIdentitySourceKey)
            ' A Nothing or empty source key still throws through GetCellValue.
            If (value Is Nothing) Then Return Nothing

            Return Me.GetStringValue(value)
        End Function
#End Region
#End Region

#End Region

#Region "StringValueList"
#Region "TryGetStringValueList"

        ''' <summary>
        ''' List counterpart of the StringValue filter. Acceptance goes only by the runtime type of
        ''' the stored object, so a column that may hold either shape needs both the single and the
        ''' list getter.
        ''' </summary>
        Private Function TryGetStringValueList(value As CellValueBase, ByRef resultValue As StringValueList) As Boolean
            ' Also False for Nothing, so an undefined list value gives False even though the cell
            ' lookup succeeded.
            If Not TypeOf value Is StringValueList Then
                Return False
            Else
                ' resultValue is written only on a match; a mismatch leaves the caller's variable
                ' as it was.
                resultValue = DirectCast(value, StringValueList)
                Return True
            End If
        End Function

        ''' <summary>
        ''' Tries to get the string value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="column">Column that specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the string value list object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no string value list.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a string value list; otherwise False.</returns>
        Public Function TryGetStringValueList(column As ColumnBase, ByRef value As StringValueList) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' A Nothing column throws ArgumentNullException here rather than returning False.
            If Not Me.TryGetCellValue(column, cellValue) Then Return False

            Return TryGetStringValueList(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the string value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnKey">Key which specifies the column where the cell exists</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the string value list object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no string value list.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a string value list; otherwise False.</returns>
        Public Function TryGetStringValueList(columnKey As Identification.ColumnKey, ByRef value As StringValueList) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' An invalid ColumnKey throws; a missing cell returns False.
            If Not Me.TryGetCellValue(columnKey, cellValue) Then Return False

            Return TryGetStringValueList(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the string value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentity">Identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the string value list object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no string value list.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a string value list; otherwise False.</returns>
        Public Function TryGetStringValueList(columnIdentity As Identification.IdentityBase, ByRef value As StringValueList) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' A Nothing identity throws; an unknown one returns False.
            If Not Me.TryGetCellValue(columnIdentity, cellValue) Then Return False

            Return TryGetStringValueList(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the string value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentityKey">The key of the identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the string value list object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no string value list.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a string value list; otherwise False.</returns>
        Public Function TryGetStringValueList(columnIdentityKey As Identification.IdentityKey, ByRef value As StringValueList) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' An invalid IdentityKey throws; an unknown one returns False.
            If Not Me.TryGetCellValue(columnIdentityKey, cellValue) Then Return False

            Return TryGetStringValueList(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the string value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey">Source key of the identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the string value list object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no string value list.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a string value list; otherwise False.</returns>
        Public Function TryGetStringValueList(columnIdentitySourceKey As String, ByRef value As StringValueList) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' A Nothing or empty source key throws; an unmatched one returns False.
            If Not Me.TryGetCellValue(columnIdentitySourceKey, cellValue) Then Return False

            Return TryGetStringValueList(cellValue, value)
        End Function

#End Region

#Region "GetStringValueList"

        ''' <summary>
        ''' TryCast yields Nothing both for an undefined value and for a value of another type.
        ''' </summary>
        Private Function GetStringValueList(value As CellValueBase) As StringValueList
            Return TryCast(value, StringValueList)
        End Function

        ''' <summary>
        ''' Gets the string value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="column">Column that specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no string value list.</returns>
        Public Function GetStringValueList(column As ColumnBase) As StringValueList
            Dim value As CellValueBase

            value = Me.GetCellValue(column)
            ' Nothing covers every lookup miss; the type test follows only for a real value.
            If (value Is Nothing) Then Return Nothing

            Return Me.GetStringValueList(value)
        End Function

        ''' <summary>
        ''' Gets the string value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnKey">Key which specifies the column where the cell exists</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no string value list.</returns>
        Public Function GetStringValueList(columnKey As Identification.ColumnKey) As StringValueList
            Dim value As CellValueBase

            value = Me.GetCellValue(columnKey)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetStringValueList(value)
        End Function

        ''' <summary>
        ''' Gets the string value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentity">Identity of the column which specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no string value list.</returns>
        Public Function GetStringValueList(columnIdentity As Identification.IdentityBase) As StringValueList
            Dim value As CellValueBase

            value = Me.GetCellValue(columnIdentity)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetStringValueList(value)
        End Function

        ''' <summary>
        ''' Gets the string value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentityKey">The key of the identity of the column which specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no string value list.</returns>
        Public Function GetStringValueList(columnIdentityKey As Identification.IdentityKey) As StringValueList
            Dim value As CellValueBase

            value = Me.GetCellValue(columnIdentityKey)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetStringValueList(value)
        End Function

        ''' <summary>
        ''' Gets the string value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey">Source key of the identity of the column which specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no string value list.</returns>
        Public Function GetStringValueList(columnIdentitySourceKey As String) As StringValueList
            Dim value As CellValueBase

            value = Me.GetCellValue(columnIdentitySourceKey)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetStringValueList(value)
        End Function

#End Region

#End Region

#Region "DoubleValue"
#Region "TryGetDoubleValue"

        ''' <summary>
        ''' DoubleValue filter. No numeric conversion happens here: a cell is accepted only if its
        ''' stored object is a DoubleValue by runtime type, or a subclass of it.
        ''' </summary>
        Private Function TryGetDoubleValue(value As CellValueBase, ByRef resultValue As DoubleValue) As Boolean
            ' Nothing fails this test, so an Available cell with an undefined value returns False
            ' from every TryGetDoubleValue overload.
            If Not TypeOf value Is DoubleValue Then
                Return False
            Else
                ' Written only on a match; on False the caller's variable keeps its earlier
                ' content.
                resultValue = DirectCast(value, DoubleValue)
                Return True
            End If
        End Function

        ''' <summary>
        ''' Tries to get the double value of a cell in a specific column.
        ''' </summary>
        ''' <param name="column">Column that specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the double value object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no double value.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a double value; otherwise False.</returns>
        Public Function TryGetDoubleValue(column As ColumnBase, ByRef value As DoubleValue) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' A Nothing column throws before any lookup.
            If Not Me.TryGetCellValue(column, cellValue) Then Return False

            Return TryGetDoubleValue(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the double value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnKey">Key which specifies the column where the cell exists</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the double value object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no double value.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a double value; otherwise False.</returns>
        Public Function TryGetDoubleValue(columnKey As Identification.ColumnKey, ByRef value As DoubleValue) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' An invalid ColumnKey throws; a missing cell returns False.
            If Not Me.TryGetCellValue(columnKey, cellValue) Then Return False

            Return TryGetDoubleValue(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the double value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentity">Identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the double value object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no double value.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a double value; otherwise False.</returns>
        Public Function TryGetDoubleValue(columnIdentity As Identification.IdentityBase, ByRef value As DoubleValue) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' A Nothing identity throws; an identity with no column in this table returns False.
            If Not Me.TryGetCellValue(columnIdentity, cellValue) Then Return False

            Return TryGetDoubleValue(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the double value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentityKey">The key of the identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the double value object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no double value.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a double value; otherwise False.</returns>
        Public Function TryGetDoubleValue(columnIdentityKey As Identification.IdentityKey, ByRef value As DoubleValue) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' An invalid IdentityKey throws; an unknown one returns False.
            If Not Me.TryGetCellValue(columnIdentityKey, cellValue) Then Return False

            Return TryGetDoubleValue(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the double value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey">Source key of the identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the double value object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no double value.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a double value; otherwise False.</returns>
        Public Function TryGetDoubleValue(columnIdentitySourceKey As String, ByRef value As DoubleValue) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' A Nothing or empty source key throws ArgumentException.
            If Not Me.TryGetCellValue(columnIdentitySourceKey, cellValue) Then Return False

            Return TryGetDoubleValue(cellValue, value)
        End Function
#End Region

#Region "GetDoubleValue"

        ''' <summary>
        ''' TryCast, so a text or integer cell read here gives Nothing instead of an exception.
        ''' </summary>
        Private Function GetDoubleValue(value As CellValueBase) As DoubleValue
            Return TryCast(value, DoubleValue)
        End Function

        ''' <summary>
        ''' Gets the double value of a cell in a specific column.
        ''' </summary>
        ''' <param name="column">Column that specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no double value.</returns>
        Public Function GetDoubleValue([column] As ColumnBase) As DoubleValue
            Dim value As CellValueBase

            value = Me.GetCellValue([column])
            ' Nothing covers a missing column, a missing or unavailable cell and an undefined
            ' value.
            If (value Is Nothing) Then Return Nothing

            Return Me.GetDoubleValue(value)
        End Function

        ''' <summary>
        ''' Gets the double value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnKey">Key which specifies the column where the cell exists</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no double value.</returns>
        Public Function GetDoubleValue(columnKey As Identification.ColumnKey) As DoubleValue
            Dim value As CellValueBase

            value = Me.GetCellValue(columnKey)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetDoubleValue(value)
        End Function

        ''' <summary>
        ''' Gets the double value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentity">Identity of the column which specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no double value.</returns>
        Public Function GetDoubleValue(columnIdentity As Identification.IdentityBase) As DoubleValue
            Dim value As CellValueBase

            value = Me.GetCellValue(columnIdentity)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetDoubleValue(value)
        End Function

        ''' <summary>
        ''' Gets the double value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentityKey">The key of the identity of the column which specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no double value.</returns>
        Public Function GetDoubleValue(columnIdentityKey As Identification.IdentityKey) As DoubleValue
            Dim value As CellValueBase

            value = Me.GetCellValue(columnIdentityKey)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetDoubleValue(value)
        End Function

        ''' <summary>
        ''' Gets the double value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey">Source key of the identity of the column which specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no double value.</returns>
        Public Function GetDoubleValue(columnIdentitySourceKey As String) As DoubleValue
            Dim value As CellValueBase

            value = Me.GetCellValue(columnIdentitySourceKey)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetDoubleValue(value)
        End Function
#End Region

#End Region

#Region "DoubleValueList"
#Region "TryGetDoubleValueList"

        ''' <summary>
        ''' Matches only a DoubleValueList. A single DoubleValue in the cell makes this return
        ''' False, and so does a Nothing value.
        ''' </summary>
        Private Function TryGetDoubleValueList(value As CellValueBase, ByRef resultValue As DoubleValueList) As Boolean
            If Not TypeOf value Is DoubleValueList Then
                Return False
            Else
                ' Hands out the cell's own list object.
                resultValue = DirectCast(value, DoubleValueList)
                Return True
            End If
        End Function

        ''' <summary>
        ''' Tries to get the double value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="column">Column that specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the double value list object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no double value list.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a double value list; otherwise False.</returns>
        Public Function TryGetDoubleValueList(column As ColumnBase, ByRef value As DoubleValueList) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' A Nothing column throws; every lookup miss returns False.
            If Not Me.TryGetCellValue(column, cellValue) Then Return False

            Return TryGetDoubleValueList(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the double value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnKey">Key which specifies the column where the cell exists</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the double value list object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no double value list.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a double value list; otherwise False.</returns>
        Public Function TryGetDoubleValueList(columnKey As Identification.ColumnKey, ByRef value As DoubleValueList) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' An invalid ColumnKey throws before the cell is read.
            If Not Me.TryGetCellValue(columnKey, cellValue) Then Return False

            Return TryGetDoubleValueList(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the double value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentity">Identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the double value list object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no double value list.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a double value list; otherwise False.</returns>
        Public Function TryGetDoubleValueList(columnIdentity As Identification.IdentityBase, ByRef value As DoubleValueList) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' A Nothing identity throws; an unknown one returns False.
            If Not Me.TryGetCellValue(columnIdentity, cellValue) Then Return False

            Return TryGetDoubleValueList(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the double value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentityKey">The key of the identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the double value list object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no double value list.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a double value list; otherwise False.</returns>
        Public Function TryGetDoubleValueList(columnIdentityKey As Identification.IdentityKey, ByRef value As DoubleValueList) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' An invalid IdentityKey throws; an unknown one returns False.
            If Not Me.TryGetCellValue(columnIdentityKey, cellValue) Then Return False

            Return TryGetDoubleValueList(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the double value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey">Source key of the identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the double value list object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no double value list.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a double value list; otherwise False.</returns>
        Public Function TryGetDoubleValueList(columnIdentitySourceKey As String, ByRef value As DoubleValueList) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' A Nothing or empty source key throws; an unmatched one returns False.
            If Not Me.TryGetCellValue(columnIdentitySourceKey, cellValue) Then Return False

            Return TryGetDoubleValueList(cellValue, value)
        End Function

#End Region

#Region "GetDoubleValueList"

        ''' <summary>
        ''' Yields Nothing for a single DoubleValue as well as for any other type.
        ''' </summary>
        Private Function GetDoubleValueList(value As CellValueBase) As DoubleValueList
            Return TryCast(value, DoubleValueList)
        End Function

        ''' <summary>
        ''' Gets the double value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="column">Column that specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no double value list.</returns>
        Public Function GetDoubleValueList(column As ColumnBase) As DoubleValueList
            Dim value As CellValueBase

            value = Me.GetCellValue(column)
            ' Nothing covers every lookup miss before the type test.
            If (value Is Nothing) Then Return Nothing

            Return Me.GetDoubleValueList(value)
        End Function

        ''' <summary>
        ''' Gets the double value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnKey">Key which specifies the column where the cell exists</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no double value list.</returns>
        Public Function GetDoubleValueList(columnKey As Identification.ColumnKey) As DoubleValueList
            Dim value As CellValueBase

            value = Me.GetCellValue(columnKey)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetDoubleValueList(value)
        End Function

        ''' <summary>
        ''' Gets the double value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentity">Identity of the column which specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no double value list.</returns>
        Public Function GetDoubleValueList(columnIdentity As Identification.IdentityBase) As DoubleValueList
            Dim value As CellValueBase

            value = Me.GetCellValue(columnIdentity)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetDoubleValueList(value)
        End Function

        ''' <summary>
        ''' Gets the double value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentityKey">The key of the identity of the column which specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no double value list.</returns>
        Public Function GetDoubleValueList(columnIdentityKey As Identification.IdentityKey) As DoubleValueList
            Dim value As CellValueBase

            value = Me.GetCellValue(columnIdentityKey)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetDoubleValueList(value)
        End Function

        ''' <summary>
        ''' Gets the double value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey">Source key of the identity of the column which specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no double value list.</returns>
        Public Function GetDoubleValueList(columnIdentitySourceKey As String) As DoubleValueList
            Dim value As CellValueBase

            value = Me.GetCellValue(columnIdentitySourceKey)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetDoubleValueList(value)
        End Function
#End Region

#End Region

#Region "BooleanValue"
#Region "TryGetBooleanValue"

        ''' <summary>
        ''' BooleanValue filter. It tests the runtime type only; text such as "true" in a
        ''' StringValue cell is not converted.
        ''' </summary>
        Private Function TryGetBooleanValue(value As CellValueBase, ByRef resultValue As BooleanValue) As Boolean
            ' False for Nothing, so an undefined value reads as a failure here.
            If Not TypeOf value Is BooleanValue Then
                Return False
            Else
                ' Written only on a match; a mismatch leaves the caller's variable unchanged.
                resultValue = DirectCast(value, BooleanValue)
                Return True
            End If
        End Function

        ''' <summary>
        ''' Tries to get the boolean value of a cell in a specific column.
        ''' </summary>
        ''' <param name="column">Column that specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the boolean value object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no boolean value.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a boolean value; otherwise False.</returns>
        Public Function TryGetBooleanValue(column As ColumnBase, ByRef value As BooleanValue) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' A Nothing column throws ArgumentNullException.
            If Not Me.TryGetCellValue(column, cellValue) Then Return False

            Return TryGetBooleanValue(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the boolean value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnKey">Key which specifies the column where the cell exists</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the boolean value object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no boolean value.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a boolean value; otherwise False.</returns>
        Public Function TryGetBooleanValue(columnKey As Identification.ColumnKey, ByRef value As BooleanValue) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' An invalid ColumnKey throws ArgumentException.
            If Not Me.TryGetCellValue(columnKey, cellValue) Then Return False

            Return TryGetBooleanValue(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the boolean value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentity">Identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the boolean value object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no boolean value.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a boolean value; otherwise False.</returns>
        Public Function TryGetBooleanValue(columnIdentity As Identification.IdentityBase, ByRef value As BooleanValue) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' A Nothing identity throws; an unknown one returns False.
            If Not Me.TryGetCellValue(columnIdentity, cellValue) Then Return False

            Return TryGetBooleanValue(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the boolean value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentityKey">The key of the identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the boolean value object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no boolean value.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a boolean value; otherwise False.</returns>
        Public Function TryGetBooleanValue(columnIdentityKey As Identification.IdentityKey, ByRef value As BooleanValue) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' An invalid IdentityKey throws; an unknown one returns False.
            If Not Me.TryGetCellValue(columnIdentityKey, cellValue) Then Return False

            Return TryGetBooleanValue(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the boolean value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey">Source key of the identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the boolean value object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no boolean value.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a boolean value; otherwise False.</returns>
        Public Function TryGetBooleanValue(columnIdentitySourceKey As String, ByRef value As BooleanValue) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' A Nothing or empty source key throws; an unmatched one returns False.
            If Not Me.TryGetCellValue(columnIdentitySourceKey, cellValue) Then Return False

            Return TryGetBooleanValue(cellValue, value)
        End Function
#End Region

#Region "TryGetLogicalValue"

        ''' <summary>
        ''' LogicalValue is tested as its own type, apart from BooleanValue. Neither kind is
        ''' converted into the other here, so which getter matches depends on the value object
        ''' actually stored in the cell.
        ''' </summary>
        Private Function TryGetLogicalValue(value As CellValueBase, ByRef resultValue As LogicalValue) As Boolean
            ' Nothing fails the test, so an undefined logical cell returns False.
            If Not TypeOf value Is LogicalValue Then
                Return False
            Else
                ' Written only on a match; otherwise the caller's variable keeps its content.
                resultValue = DirectCast(value, LogicalValue)
                Return True
            End If
        End Function

        ''' <summary>
        ''' Tries to get the logical value of a cell in a specific column.
        ''' </summary>
        ''' <param name="column">Column that specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the logical value object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no logical value.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a logical value; otherwise False.</returns>
        Public Function TryGetLogicalValue(column As ColumnBase, ByRef value As LogicalValue) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' A Nothing column throws before the lookup.
            If Not Me.TryGetCellValue(column, cellValue) Then Return False

            Return TryGetLogicalValue(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the logical value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnKey">Key which specifies the column where the cell exists</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the logical value object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no logical value.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a logical value; otherwise False.</returns>
        Public Function TryGetLogicalValue(columnKey As Identification.ColumnKey, ByRef value As LogicalValue) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' An invalid ColumnKey throws; a missing cell returns False.
            If Not Me.TryGetCellValue(columnKey, cellValue) Then Return False

            Return TryGetLogicalValue(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the logical value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentity">Identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the logical value object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no logical value.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a logical value; otherwise False.</returns>
        Public Function TryGetLogicalValue(columnIdentity As Identification.IdentityBase, ByRef value As LogicalValue) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' A Nothing identity throws; an unknown one returns False.
            If Not Me.TryGetCellValue(columnIdentity, cellValue) Then Return False

            Return TryGetLogicalValue(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the logical value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentityKey">The key of the identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the logical value object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no logical value.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a logical value; otherwise False.</returns>
        Public Function TryGetLogicalValue(columnIdentityKey As Identification.IdentityKey, ByRef value As LogicalValue) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' An invalid IdentityKey throws; an unknown one returns False.
            If Not Me.TryGetCellValue(columnIdentityKey, cellValue) Then Return False

            Return TryGetLogicalValue(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the logical value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey">Source key of the identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the logical value object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no logical value.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a logical value; otherwise False.</returns>
        Public Function TryGetLogicalValue(columnIdentitySourceKey As String, ByRef value As LogicalValue) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' A Nothing or empty source key throws; an unmatched one returns False.
            If Not Me.TryGetCellValue(columnIdentitySourceKey, cellValue) Then Return False

            Return TryGetLogicalValue(cellValue, value)
        End Function
#End Region

#Region "GetBooleanValue"

        ''' <summary>
        ''' TryCast, so a LogicalValue cell or a cell of any other type yields Nothing here unless
        ''' its object is a BooleanValue.
        ''' </summary>
        Private Function GetBooleanValue(value As CellValueBase) As BooleanValue
            Return TryCast(value, BooleanValue)
        End Function

        ''' <summary>
        ''' Gets the boolean value of a cell in a specific column.
        ''' </summary>
        ''' <param name="column">Column that specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no boolean value.</returns>
        Public Function GetBooleanValue([column] As ColumnBase) As BooleanValue
            Dim value As CellValueBase

            value = Me.GetCellValue([column])
            ' Nothing covers every lookup miss and an undefined value.
            If (value Is Nothing) Then Return Nothing

            Return Me.GetBooleanValue(value)
        End Function

        ''' <summary>
        ''' Gets the boolean value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnKey">Key which specifies the column where the cell exists</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no boolean value.</returns>
        Public Function GetBooleanValue(columnKey As Identification.ColumnKey) As BooleanValue
            Dim value As CellValueBase

            value = Me.GetCellValue(columnKey)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetBooleanValue(value)
        End Function

        ''' <summary>
        ''' Gets the boolean value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentity">Identity of the column which specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no boolean value.</returns>
        Public Function GetBooleanValue(columnIdentity As Identification.IdentityBase) As BooleanValue
            Dim value As CellValueBase

            value = Me.GetCellValue(columnIdentity)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetBooleanValue(value)
        End Function

        ''' <summary>
        ''' Gets the boolean value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentityKey">The key of the identity of the column which specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no boolean value.</returns>
        Public Function GetBooleanValue(columnIdentityKey As Identification.IdentityKey) As BooleanValue
            Dim value As CellValueBase

            value = Me.GetCellValue(columnIdentityKey)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetBooleanValue(value)
        End Function

        ''' <summary>
        ''' Gets the boolean value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey">Source key of the identity of the column which specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no boolean value.</returns>
        Public Function GetBooleanValue(columnIdentitySourceKey As String) As BooleanValue
            Dim value As CellValueBase

            value = Me.GetCellValue(columnIdentitySourceKey)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetBooleanValue(value)
        End Function
#End Region

#End Region

#Region "BooleanValueList"
#Region "TryGetBooleanValueList"

        ''' <summary>
        ''' Matches only a BooleanValueList. A single BooleanValue or a Nothing value makes this
        ''' return False.
        ''' </summary>
        Private Function TryGetBooleanValueList(value As CellValueBase, ByRef resultValue As BooleanValueList) As Boolean
            If Not TypeOf value Is BooleanValueList Then
                Return False
            Else
                ' Hands out the cell's own list object; nothing is copied here.
                resultValue = DirectCast(value, BooleanValueList)
                Return True
            End If
        End Function

        ''' <summary>
        ''' Tries to get the boolean value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="column">Column that specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the boolean value list object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no boolean value list.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a boolean value list; otherwise False.</returns>
        Public Function TryGetBooleanValueList(column As ColumnBase, ByRef value As BooleanValueList) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' A Nothing column throws; lookup misses return False.
            If Not Me.TryGetCellValue(column, cellValue) Then Return False

            Return TryGetBooleanValueList(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the boolean value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnKey">Key which specifies the column where the cell exists</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the boolean value list object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no boolean value list.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a boolean value list; otherwise False.</returns>
        Public Function TryGetBooleanValueList(columnKey As Identification.ColumnKey, ByRef value As BooleanValueList) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' An invalid ColumnKey throws before the cell is read.
            If Not Me.TryGetCellValue(columnKey, cellValue) Then Return False

            Return TryGetBooleanValueList(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the boolean value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentity">Identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the boolean value list object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no boolean value list.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a boolean value list; otherwise False.</returns>
        Public Function TryGetBooleanValueList(columnIdentity As Identification.IdentityBase, ByRef value As BooleanValueList) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' A Nothing identity throws; an unknown one returns False.
            If Not Me.TryGetCellValue(columnIdentity, cellValue) Then Return False

            Return TryGetBooleanValueList(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the boolean value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentityKey">The key of the identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the boolean value list object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no boolean value list.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a boolean value list; otherwise False.</returns>
        Public Function TryGetBooleanValueList(columnIdentityKey As Identification.IdentityKey, ByRef value As BooleanValueList) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' An invalid IdentityKey throws; an unknown one returns False.
            If Not Me.TryGetCellValue(columnIdentityKey, cellValue) Then Return False

            Return TryGetBooleanValueList(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the boolean value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey">Source key of the identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the boolean value list object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no boolean value list.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a boolean value list; otherwise False.</returns>
        Public Function TryGetBooleanValueList(columnIdentitySourceKey As String, ByRef value As BooleanValueList) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' A Nothing or empty source key throws; an unmatched one returns False.
            If Not Me.TryGetCellValue(columnIdentitySourceKey, cellValue) Then Return False

            Return TryGetBooleanValueList(cellValue, value)
        End Function

#End Region

#Region "GetBooleanValueList"

        ''' <summary>
        ''' Yields Nothing for a single BooleanValue and for any other type.
        ''' </summary>
        Private Function GetBooleanValueList(value As CellValueBase) As BooleanValueList
            Return TryCast(value, BooleanValueList)
        End Function

        ''' <summary>
        ''' Gets the boolean value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="column">Column that specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no boolean value list.</returns>
        Public Function GetBooleanValueList(column As ColumnBase) As BooleanValueList
            Dim value As CellValueBase

            value = Me.GetCellValue(column)
            ' Nothing covers every lookup miss before the type test.
            If (value Is Nothing) Then Return Nothing

            Return Me.GetBooleanValueList(value)
        End Function

        ''' <summary>
        ''' Gets the boolean value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnKey">Key which specifies the column where the cell exists</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no boolean value list.</returns>
        Public Function GetBooleanValueList(columnKey As Identification.ColumnKey) As BooleanValueList
            Dim value As CellValueBase

            value = Me.GetCellValue(columnKey)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetBooleanValueList(value)
        End Function

        ''' <summary>
        ''' Gets the boolean value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentity">Identity of the column which specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no boolean value list.</returns>
        Public Function GetBooleanValueList(columnIdentity As Identification.IdentityBase) As BooleanValueList
            Dim value As CellValueBase

            value = Me.GetCellValue(columnIdentity)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetBooleanValueList(value)
        End Function

        ''' <summary>
        ''' Gets the boolean value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentityKey">The key of the identity of the column which specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no boolean value list.</returns>
        Public Function GetBooleanValueList(columnIdentityKey As Identification.IdentityKey) As BooleanValueList
            Dim value As CellValueBase

            value = Me.GetCellValue(columnIdentityKey)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetBooleanValueList(value)
        End Function

        ''' <summary>
        ''' Gets the boolean value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey">Source key of the identity of the column which specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no boolean value list.</returns>
        Public Function GetBooleanValueList(columnIdentitySourceKey As String) As BooleanValueList
            Dim value As CellValueBase

            value = Me.GetCellValue(columnIdentitySourceKey)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetBooleanValueList(value)
        End Function
#End Region

#End Region

#Region "IntegerValue"
#Region "TryGetIntegerValue"

        ''' <summary>
        ''' IntegerValue filter. Acceptance depends only on the runtime type of the stored object; a
        ''' DoubleValue cell is not rounded or converted here.
        ''' </summary>
        Private Function TryGetIntegerValue(value As CellValueBase, ByRef resultValue As IntegerValue) As Boolean
            ' False for Nothing, so an undefined integer cell fails here.
            If Not TypeOf value Is IntegerValue Then
                Return False
            Else
                ' Written only on a match; a mismatch leaves the caller's variable as it was.
                resultValue = DirectCast(value, IntegerValue)
                Return True
            End If
        End Function

        ''' <summary>
        ''' Tries to get the integer value of a cell in a specific column.
        ''' </summary>
        ''' <param name="column">Column that specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the integer value object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no integer value.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a integer value; otherwise False.</returns>
        Public Function TryGetIntegerValue(column As ColumnBase, ByRef value As IntegerValue) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' A Nothing column throws ArgumentNullException.
            If Not Me.TryGetCellValue(column, cellValue) Then Return False

            Return TryGetIntegerValue(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the integer value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnKey">Key which specifies the column where the cell exists</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the integer value object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no integer value.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a integer value; otherwise False.</returns>
        Public Function TryGetIntegerValue(columnKey As Identification.ColumnKey, ByRef value As IntegerValue) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' An invalid ColumnKey throws ArgumentException.
            If Not Me.TryGetCellValue(columnKey, cellValue) Then Return False

            Return TryGetIntegerValue(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the integer value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentity">Identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the integer value object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no integer value.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a integer value; otherwise False.</returns>
        Public Function TryGetIntegerValue(columnIdentity As Identification.IdentityBase, ByRef value As IntegerValue) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' A Nothing identity throws; an unknown one returns False.
            If Not Me.TryGetCellValue(columnIdentity, cellValue) Then Return False

            Return TryGetIntegerValue(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the integer value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentityKey">The key of the identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the integer value object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no integer value.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a integer value; otherwise False.</returns>
        Public Function TryGetIntegerValue(columnIdentityKey As Identification.IdentityKey, ByRef value As IntegerValue) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' An invalid IdentityKey throws; an unknown one returns False.
            If Not Me.TryGetCellValue(columnIdentityKey, cellValue) Then Return False

            Return TryGetIntegerValue(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the integer value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey">Source key of the identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the integer value object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no integer value.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a integer value; otherwise False.</returns>
        Public Function TryGetIntegerValue(columnIdentitySourceKey As String, ByRef value As IntegerValue) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' A Nothing or empty source key throws; an unmatched one returns False.
            If Not Me.TryGetCellValue(columnIdentitySourceKey, cellValue) Then Return False

            Return TryGetIntegerValue(cellValue, value)
        End Function
#End Region

#Region "GetIntegerValue"

        ''' <summary>
        ''' TryCast, so a cell of another type gives Nothing rather than an exception.
        ''' </summary>
        Private Function GetIntegerValue(value As CellValueBase) As IntegerValue
            Return TryCast(value, IntegerValue)
        End Function

        ''' <summary>
        ''' Gets the integer value of a cell in a specific column.
        ''' </summary>
        ''' <param name="column">Column that specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no integer value.</returns>
        Public Function GetIntegerValue([column] As ColumnBase) As IntegerValue
            Dim value As CellValueBase

            value = Me.GetCellValue([column])
            ' Nothing covers a missing column, a missing or unavailable cell and an undefined
            ' value.
            If (value Is Nothing) Then Return Nothing

            Return Me.GetIntegerValue(value)
        End Function

        ''' <summary>
        ''' Gets the integer value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnKey">Key which specifies the column where the cell exists</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no integer value.</returns>
        Public Function GetIntegerValue(columnKey As Identification.ColumnKey) As IntegerValue
            Dim value As CellValueBase

            value = Me.GetCellValue(columnKey)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetIntegerValue(value)
        End Function

        ''' <summary>
        ''' Gets the integer value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentity">Identity of the column which specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no integer value.</returns>
        Public Function GetIntegerValue(columnIdentity As Identification.IdentityBase) As IntegerValue
            Dim value As CellValueBase

            value = Me.GetCellValue(columnIdentity)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetIntegerValue(value)
        End Function

        ''' <summary>
        ''' Gets the integer value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentityKey">The key of the identity of the column which specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no integer value.</returns>
        Public Function GetIntegerValue(columnIdentityKey As Identification.IdentityKey) As IntegerValue
            Dim value As CellValueBase

            value = Me.GetCellValue(columnIdentityKey)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetIntegerValue(value)
        End Function

        ''' <summary>
        ''' Gets the integer value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey">Source key of the identity of the column which specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no integer value.</returns>
        Public Function GetIntegerValue(columnIdentitySourceKey As String) As IntegerValue
            Dim value As CellValueBase

            value = Me.GetCellValue(columnIdentitySourceKey)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetIntegerValue(value)
        End Function
#End Region

#End Region

#Region "IntegerValueList"
#Region "TryGetIntegerValueList"

        ''' <summary>
        ''' Matches only an IntegerValueList. A single IntegerValue or a Nothing value gives False.
        ''' </summary>
        Private Function TryGetIntegerValueList(value As CellValueBase, ByRef resultValue As IntegerValueList) As Boolean
            If Not TypeOf value Is IntegerValueList Then
                Return False
            Else
                ' Hands out the cell's own list object.
                resultValue = DirectCast(value, IntegerValueList)
                Return True
            End If
        End Function

        ''' <summary>
        ''' Tries to get the integer value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="column">Column that specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the integer value list object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no integer value list.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a integer value list; otherwise False.</returns>
        Public Function TryGetIntegerValueList(column As ColumnBase, ByRef value As IntegerValueList) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' A Nothing column throws; lookup misses return False.
            If Not Me.TryGetCellValue(column, cellValue) Then Return False

            Return TryGetIntegerValueList(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the integer value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnKey">Key which specifies the column where the cell exists</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the integer value list object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no integer value list.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a integer value list; otherwise False.</returns>
        Public Function TryGetIntegerValueList(columnKey As Identification.ColumnKey, ByRef value As IntegerValueList) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' An invalid ColumnKey throws before the cell is read.
            If Not Me.TryGetCellValue(columnKey, cellValue) Then Return False

            Return TryGetIntegerValueList(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the integer value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentity">Identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the integer value list object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no integer value list.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a integer value list; otherwise False.</returns>
        Public Function TryGetIntegerValueList(columnIdentity As Identification.IdentityBase, ByRef value As IntegerValueList) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' A Nothing identity throws; an unknown one returns False.
            If Not Me.TryGetCellValue(columnIdentity, cellValue) Then Return False

            Return TryGetIntegerValueList(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the integer value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentityKey">The key of the identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the integer value list object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no integer value list.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a integer value list; otherwise False.</returns>
        Public Function TryGetIntegerValueList(columnIdentityKey As Identification.IdentityKey, ByRef value As IntegerValueList) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' An invalid IdentityKey throws; an unknown one returns False.
            If Not Me.TryGetCellValue(columnIdentityKey, cellValue) Then Return False

            Return TryGetIntegerValueList(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the integer value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey">Source key of the identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the integer value list object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no integer value list.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a integer value list; otherwise False.</returns>
        Public Function TryGetIntegerValueList(columnIdentitySourceKey As String, ByRef value As IntegerValueList) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' A Nothing or empty source key throws; an unmatched one returns False.
            If Not Me.TryGetCellValue(columnIdentitySourceKey, cellValue) Then Return False

            Return TryGetIntegerValueList(cellValue, value)
        End Function

#End Region

#Region "GetIntegerValueList"

        ''' <summary>
        ''' Yields Nothing for a single IntegerValue and for any other type.
        ''' </summary>
        Private Function GetIntegerValueList(value As CellValueBase) As IntegerValueList
            Return TryCast(value, IntegerValueList)
        End Function

        ''' <summary>
        ''' Gets the integer value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="column">Column that specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no integer value list.</returns>
        Public Function GetIntegerValueList(column As ColumnBase) As IntegerValueList
            Dim value As CellValueBase

            value = Me.GetCellValue(column)
            ' Nothing covers every lookup miss before the type test.
            If (value Is Nothing) Then Return Nothing

            Return Me.GetIntegerValueList(value)
        End Function

        ''' <summary>
        ''' Gets the integer value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnKey">Key which specifies the column where the cell exists</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no integer value list.</returns>
        Public Function GetIntegerValueList(columnKey As Identification.ColumnKey) As IntegerValueList
            Dim value As CellValueBase

            value = Me.GetCellValue(columnKey)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetIntegerValueList(value)
        End Function

        ''' <summary>
        ''' Gets the integer value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentity">Identity of the column which specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no integer value list.</returns>
        Public Function GetIntegerValueList(columnIdentity As Identification.IdentityBase) As IntegerValueList
            Dim value As CellValueBase

            value = Me.GetCellValue(columnIdentity)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetIntegerValueList(value)
        End Function

        ''' <summary>
        ''' Gets the integer value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentityKey">The key of the identity of the column which specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no integer value list.</returns>
        Public Function GetIntegerValueList(columnIdentityKey As Identification.IdentityKey) As IntegerValueList
            Dim value As CellValueBase

            value = Me.GetCellValue(columnIdentityKey)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetIntegerValueList(value)
        End Function

        ''' <summary>
        ''' Gets the integer value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey">Source key of the identity of the column which specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no integer value list.</returns>
        Public Function GetIntegerValueList(columnIdentitySourceKey As String) As IntegerValueList
            Dim value As CellValueBase

            value = Me.GetCellValue(columnIdentitySourceKey)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetIntegerValueList(value)
        End Function
#End Region

#End Region

#Region "MeasureValue"
#Region "TryGetMeasureValue"

        ''' <summary>
        ''' MeasureValue filter. The object is returned as stored; no unit or scale handling is done
        ''' here, and plain DoubleValue cells do not match.
        ''' </summary>
        Private Function TryGetMeasureValue(value As CellValueBase, ByRef resultValue As MeasureValue) As Boolean
            ' False for Nothing, so an undefined measure fails here.
            If Not TypeOf value Is MeasureValue Then
                Return False
            Else
                ' Written only on a match; otherwise the caller's variable keeps its content.
                resultValue = DirectCast(value, MeasureValue)
                Return True
            End If
        End Function

        ''' <summary>
        ''' Tries to get the measure value of a cell in a specific column.
        ''' </summary>
        ''' <param name="column">Column that specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the measure value object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no measure value.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a measure value; otherwise False.</returns>
        Public Function TryGetMeasureValue(column As ColumnBase, ByRef value As MeasureValue) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' A Nothing column throws before the lookup.
            If Not Me.TryGetCellValue(column, cellValue) Then Return False

            Return TryGetMeasureValue(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the measure value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnKey">Key which specifies the column where the cell exists</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the measure value object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no measure value.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a measure value; otherwise False.</returns>
        Public Function TryGetMeasureValue(columnKey As Identification.ColumnKey, ByRef value As MeasureValue) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' An invalid ColumnKey throws; a missing cell returns False.
            If Not Me.TryGetCellValue(columnKey, cellValue) Then Return False

            Return TryGetMeasureValue(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the measure value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentity">Identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the measure value object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no measure value.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a measure value; otherwise False.</returns>
        Public Function TryGetMeasureValue(columnIdentity As Identification.IdentityBase, ByRef value As MeasureValue) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' A Nothing identity throws; an unknown one returns False.
            If Not Me.TryGetCellValue(columnIdentity, cellValue) Then Return False

            Return TryGetMeasureValue(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the measure value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentityKey">The key of the identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the measure value object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no measure value.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a measure value; otherwise False.</returns>
        Public Function TryGetMeasureValue(columnIdentityKey As Identification.IdentityKey, ByRef value As MeasureValue) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' An invalid IdentityKey throws; an unknown one returns False.
            If Not Me.TryGetCellValue(columnIdentityKey, cellValue) Then Return False

            Return TryGetMeasureValue(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the measure value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey">Source key of the identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the measure value object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no measure value.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a measure value; otherwise False.</returns>
        Public Function TryGetMeasureValue(columnIdentitySourceKey As String, ByRef value As MeasureValue) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' A Nothing or empty source key throws; an unmatched one returns False.
            If Not Me.TryGetCellValue(columnIdentitySourceKey, cellValue) Then Return False

            Return TryGetMeasureValue(cellValue, value)
        End Function
#End Region

#Region "GetMeasureValue"

        ''' <summary>
        ''' TryCast, so a cell of another type yields Nothing instead of an exception.
        ''' </summary>
        Private Function GetMeasureValue(value As CellValueBase) As MeasureValue
            Return TryCast(value, MeasureValue)
        End Function

        ''' <summary>
        ''' Gets the measure value of a cell in a specific column.
        ''' </summary>
        ''' <param name="column">Column that specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no measure value.</returns>
        Public Function GetMeasureValue([column] As ColumnBase) As MeasureValue
            Dim value As CellValueBase

            value = Me.GetCellValue([column])
            ' Nothing covers every lookup miss and an undefined value.
            If (value Is Nothing) Then Return Nothing

            Return Me.GetMeasureValue(value)
        End Function

        ''' <summary>
        ''' Gets the measure value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnKey">Key which specifies the column where the cell exists</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no measure value.</returns>
        Public Function GetMeasureValue(columnKey As Identification.ColumnKey) As MeasureValue
            Dim value As CellValueBase

            value = Me.GetCellValue(columnKey)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetMeasureValue(value)
        End Function

        ''' <summary>
        ''' Gets the measure value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentity">Identity of the column which specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no measure value.</returns>
        Public Function GetMeasureValue(columnIdentity As Identification.IdentityBase) As MeasureValue
            Dim value As CellValueBase

            value = Me.GetCellValue(columnIdentity)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetMeasureValue(value)
        End Function

        ''' <summary>
        ''' Gets the measure value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentityKey">The key of the identity of the column which specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no measure value.</returns>
        Public Function GetMeasureValue(columnIdentityKey As Identification.IdentityKey) As MeasureValue
            Dim value As CellValueBase

            value = Me.GetCellValue(columnIdentityKey)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetMeasureValue(value)
        End Function

        ''' <summary>
        ''' Gets the measure value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey">Source key of the identity of the column which specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no measure value.</returns>
        Public Function GetMeasureValue(columnIdentitySourceKey As String) As MeasureValue
            Dim value As CellValueBase

            value = Me.GetCellValue(columnIdentitySourceKey)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetMeasureValue(value)
        End Function
#End Region

#End Region

#Region "MeasureValueList"
#Region "TryGetMeasureValueList"

        ''' <summary>
        ''' Matches only a MeasureValueList. A single MeasureValue or a Nothing value gives False.
        ''' </summary>
        Private Function TryGetMeasureValueList(value As CellValueBase, ByRef resultValue As MeasureValueList) As Boolean
            If Not TypeOf value Is MeasureValueList Then
                Return False
            Else
                ' Hands out the cell's own list object.
                resultValue = DirectCast(value, MeasureValueList)
                Return True
            End If
        End Function

        ''' <summary>
        ''' Tries to get the measure value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="column">Column that specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the measure value list object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no measure value list.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a measure value list; otherwise False.</returns>
        Public Function TryGetMeasureValueList(column As ColumnBase, ByRef value As MeasureValueList) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' A Nothing column throws; lookup misses return False.
            If Not Me.TryGetCellValue(column, cellValue) Then Return False

            Return TryGetMeasureValueList(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the measure value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnKey">Key which specifies the column where the cell exists</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the measure value list object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no measure value list.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a measure value list; otherwise False.</returns>
        Public Function TryGetMeasureValueList(columnKey As Identification.ColumnKey, ByRef value As MeasureValueList) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' An invalid ColumnKey throws before the cell is read.
            If Not Me.TryGetCellValue(columnKey, cellValue) Then Return False

            Return TryGetMeasureValueList(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the measure value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentity">Identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the measure value list object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no measure value list.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a measure value list; otherwise False.</returns>
        Public Function TryGetMeasureValueList(columnIdentity As Identification.IdentityBase, ByRef value As MeasureValueList) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' A Nothing identity throws; an unknown one returns False.
            If Not Me.TryGetCellValue(columnIdentity, cellValue) Then Return False

            Return TryGetMeasureValueList(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the measure value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentityKey">The key of the identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the measure value list object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no measure value list.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a measure value list; otherwise False.</returns>
        Public Function TryGetMeasureValueList(columnIdentityKey As Identification.IdentityKey, ByRef value As MeasureValueList) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' An invalid IdentityKey throws; an unknown one returns False.
            If Not Me.TryGetCellValue(columnIdentityKey, cellValue) Then Return False

            Return TryGetMeasureValueList(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the measure value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey">Source key of the identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the measure value list object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no measure value list.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a measure value list; otherwise False.</returns>
        Public Function TryGetMeasureValueList(columnIdentitySourceKey As String, ByRef value As MeasureValueList) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' A Nothing or empty source key throws; an unmatched one returns False.
            If Not Me.TryGetCellValue(columnIdentitySourceKey, cellValue) Then Return False

            Return TryGetMeasureValueList(cellValue, value)
        End Function

#End Region

#Region "GetMeasureValueList"

        ''' <summary>
        ''' Yields Nothing for a single MeasureValue and for any other type.
        ''' </summary>
        Private Function GetMeasureValueList(value As CellValueBase) As MeasureValueList
            Return TryCast(value, MeasureValueList)
        End Function

        ''' <summary>
        ''' Gets the measure value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="column">Column that specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no measure value list.</returns>
        Public Function GetMeasureValueList(column As ColumnBase) As MeasureValueList
            Dim value As CellValueBase

            value = Me.GetCellValue(column)
            ' Nothing covers every lookup miss before the type test.
            If (value Is Nothing) Then Return Nothing

            Return Me.GetMeasureValueList(value)
        End Function

        ''' <summary>
        ''' Gets the measure value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnKey">Key which specifies the column where the cell exists</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no measure value list.</returns>
        Public Function GetMeasureValueList(columnKey As Identification.ColumnKey) As MeasureValueList
            Dim value As CellValueBase

            value = Me.GetCellValue(columnKey)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetMeasureValueList(value)
        End Function

        ''' <summary>
        ''' Gets the measure value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentity">Identity of the column which specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no measure value list.</returns>
        Public Function GetMeasureValueList(columnIdentity As Identification.IdentityBase) As MeasureValueList
            Dim value As CellValueBase

            value = Me.GetCellValue(columnIdentity)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetMeasureValueList(value)
        End Function

        ''' <summary>
        ''' Gets the measure value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentityKey">The key of the identity of the column which specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no measure value list.</returns>
        Public Function GetMeasureValueList(columnIdentityKey As Identification.IdentityKey) As MeasureValueList
            Dim value As CellValueBase

            value = Me.GetCellValue(columnIdentityKey)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetMeasureValueList(value)
        End Function

        ''' <summary>
        ''' Gets the measure value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey">Source key of the identity of the column which specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no measure value list.</returns>
        Public Function GetMeasureValueList(columnIdentitySourceKey As String) As MeasureValueList
            Dim value As CellValueBase

            value = Me.GetCellValue(columnIdentitySourceKey)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetMeasureValueList(value)
        End Function
#End Region

#End Region

#Region "ReferenceValue"
#Region "TryGetReferenceValue"

        ''' <summary>
        ''' ReferenceValue filter. It only checks the type; whether the reference leads to an
        ''' existing row is decided later, in TryGetReferencedRow.
        ''' </summary>
        Private Function TryGetReferenceValue(value As CellValueBase, ByRef resultValue As ReferenceValue) As Boolean
            ' False for Nothing, so an Available cell with an undefined reference fails here.
            If Not TypeOf value Is ReferenceValue Then
                Return False
            Else
                ' Written only on a match; a mismatch leaves the caller's variable unchanged.
                resultValue = DirectCast(value, ReferenceValue)
                Return True
            End If
        End Function

        ''' <summary>
        ''' Tries to get the reference value of a cell in a specific column.
        ''' </summary>
        ''' <param name="column">Column that specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the reference value object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no reference value.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a reference value; otherwise False.</returns>
        Public Function TryGetReferenceValue(column As ColumnBase, ByRef value As ReferenceValue) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' A Nothing column throws ArgumentNullException.
            If Not Me.TryGetCellValue(column, cellValue) Then Return False

            Return TryGetReferenceValue(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the reference value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnKey">Key which specifies the column where the cell exists</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the reference value object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no reference value.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a reference value; otherwise False.</returns>
        Public Function TryGetReferenceValue(columnKey As Identification.ColumnKey, ByRef value As ReferenceValue) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' An invalid ColumnKey throws ArgumentException.
            If Not Me.TryGetCellValue(columnKey, cellValue) Then Return False

            Return TryGetReferenceValue(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the reference value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentity">Identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the reference value object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no reference value.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a reference value; otherwise False.</returns>
        Public Function TryGetReferenceValue(columnIdentity As Identification.IdentityBase, ByRef value As ReferenceValue) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' A Nothing identity throws; an unknown one returns False.
            If Not Me.TryGetCellValue(columnIdentity, cellValue) Then Return False

            Return TryGetReferenceValue(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the reference value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentityKey">The key of the identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the reference value object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no reference value.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a reference value; otherwise False.</returns>
        Public Function TryGetReferenceValue(columnIdentityKey As Identification.IdentityKey, ByRef value As ReferenceValue) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' An invalid IdentityKey throws; an unknown one returns False.
            If Not Me.TryGetCellValue(columnIdentityKey, cellValue) Then Return False

            Return TryGetReferenceValue(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the reference value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey">Source key of the identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the reference value object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no reference value.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a reference value; otherwise False.</returns>
        Public Function TryGetReferenceValue(columnIdentitySourceKey As String, ByRef value As ReferenceValue) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' A Nothing or empty source key throws; an unmatched one returns False.
            If Not Me.TryGetCellValue(columnIdentitySourceKey, cellValue) Then Return False

            Return TryGetReferenceValue(cellValue, value)
        End Function
#End Region

#Region "TryGetReferencedRow"
        ''' <summary>
        ''' Two steps: read the cell's ReferenceValue, then resolve it to a row through the model's
        ''' helper. It returns False when either step fails, so the caller cannot tell an empty or
        ''' non-reference cell from a reference whose target row the model cannot find. row is
        ''' written only after both steps succeed; otherwise it keeps the caller's content.
        ''' </summary>
        Public Function TryGetReferencedRow(column As ColumnBase, ByRef row As Row) As Boolean
            Dim refValue As ReferenceValue
            Dim refRow As Row

            refValue = Nothing
            ' Only a single ReferenceValue passes this step. A cell holding a ReferenceValueList
            ' fails here; use TryGetReferencedRows for it. Argument errors from the column lookup
            ' still throw.
            If Not Me.TryGetReferenceValue([column], refValue) Then Return False

            refRow = Nothing
            ' Resolution is done by the model's helper, not by this row's table, so the target row
            ' is found by whatever rules TryGetTableRow applies to the reference.
            If Not Me._parentRow.Model.Helper.TryGetTableRow(refValue, refRow) Then Return False

            ' Assigned from the local only on full success, so a failed resolution never leaves a
            ' half-set row in the caller's variable.
            row = refRow
            Return True
        End Function

        Public Function TryGetReferencedRow(columnKey As Identification.ColumnKey, ByRef row As Row) As Boolean
            Dim refValue As ReferenceValue
            Dim refRow As Row

            refValue = Nothing
            ' An invalid ColumnKey throws here rather than returning False.
            If Not Me.TryGetReferenceValue(columnKey, refValue) Then Return False

            refRow = Nothing
            ' The same resolution as in the ColumnBase form; a reference with no row behind it
            ' gives False.
            If Not Me._parentRow.Model.Helper.TryGetTableRow(refValue, refRow) Then Return False

            ' Set only after both steps succeeded.
            row = refRow
            Return True
        End Function

        Public Function TryGetReferencedRow(columnIdentity As Identification.IdentityBase, ByRef row As Row) As Boolean
            Dim refValue As ReferenceValue
            Dim refRow As Row

            refValue = Nothing
            ' A Nothing identity throws; an identity without a column returns False.
            If Not Me.TryGetReferenceValue(columnIdentity, refValue) Then Return False

            refRow = Nothing
            ' Failure here means the cell held a reference that the model helper could not
            ' resolve.
            If Not Me._parentRow.Model.Helper.TryGetTableRow(refValue, refRow) Then Return False

            ' The caller's row is untouched on any earlier False.
            row = refRow
            Return True
        End Function

        Public Function TryGetReferencedRow(columnIdentityKey As Identification.IdentityKey, ByRef row As Row) As Boolean
            Dim refValue As ReferenceValue
            Dim refRow As Row

            refValue = Nothing
            ' An invalid IdentityKey throws; an unknown one returns False.
            If Not Me.TryGetReferenceValue(columnIdentityKey, refValue) Then Return False

            refRow = Nothing
            ' Resolved through the model helper, as in the other forms.
            If Not Me._parentRow.Model.Helper.TryGetTableRow(refValue, refRow) Then Return False

            ' Written only on full success.
            row = refRow
            Return True
        End Function

        Public Function TryGetReferencedRow(columnIdentitySourceKey As String, ByRef row As Row) As Boolean
            Dim refValue As ReferenceValue
            Dim refRow As Row

            refValue = Nothing
            ' A Nothing or empty source key throws ArgumentException.
            If Not Me.TryGetReferenceValue(columnIdentitySourceKey, refValue) Then Return False

            refRow = Nothing
            ' The same two-step rule: both the read and the resolution must succeed.
            If Not Me._parentRow.Model.Helper.TryGetTableRow(refValue, refRow) Then Return False

            ' Written only on full success.
            row = refRow
            Return True
        End Function
#End Region

#Region "GetReferenceValue"

        ''' <summary>
        ''' TryCast, so a list or any other type yields Nothing. The reference is returned without
        ''' being resolved to a row.
        ''' </summary>
        Private Function GetReferenceValue(value As CellValueBase) As ReferenceValue
            Return TryCast(value, ReferenceValue)
        End Function

        ''' <summary>
        ''' Gets the reference value of a cell in a specific column.
        ''' </summary>
        ''' <param name="column">Column that specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no reference value.</returns>
        Public Function GetReferenceValue([column] As ColumnBase) As ReferenceValue
            Dim value As CellValueBase

            value = Me.GetCellValue([column])
            ' Nothing covers every lookup miss and an undefined value.
            If (value Is Nothing) Then Return Nothing

            Return Me.GetReferenceValue(value)
        End Function

        ''' <summary>
        ''' Gets the reference value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnKey">Key which specifies the column where the cell exists</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no reference value.</returns>
        Public Function GetReferenceValue(columnKey As Identification.ColumnKey) As ReferenceValue
            Dim value As CellValueBase

            value = Me.GetCellValue(columnKey)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetReferenceValue(value)
        End Function

        ''' <summary>
        ''' Gets the reference value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentity">Identity of the column which specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no reference value.</returns>
        Public Function GetReferenceValue(columnIdentity As Identification.IdentityBase) As ReferenceValue
            Dim value As CellValueBase

            value = Me.GetCellValue(columnIdentity)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetReferenceValue(value)
        End Function

        ''' <summary>
        ''' Gets the reference value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentityKey">The key of the identity of the column which specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no reference value.</returns>
        Public Function GetReferenceValue(columnIdentityKey As Identification.IdentityKey) As ReferenceValue
            Dim value As CellValueBase

            value = Me.GetCellValue(columnIdentityKey)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetReferenceValue(value)
        End Function

        ''' <summary>
        ''' Gets the reference value of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey">Source key of the identity of the column which specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no reference value.</returns>
        Public Function GetReferenceValue(columnIdentitySourceKey As String) As ReferenceValue
            Dim value As CellValueBase

            value = Me.GetCellValue(columnIdentitySourceKey)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetReferenceValue(value)
        End Function
#End Region

#End Region

#Region "ReferenceValueList"
#Region "TryGetReferenceValueList"

        ''' <summary>
        ''' Matches only a ReferenceValueList. A single ReferenceValue or a Nothing value gives
        ''' False.
        ''' </summary>
        Private Function TryGetReferenceValueList(value As CellValueBase, ByRef resultValue As ReferenceValueList) As Boolean
            If Not TypeOf value Is ReferenceValueList Then
                Return False
            Else
                ' Hands out the cell's own list object.
                resultValue = DirectCast(value, ReferenceValueList)
                Return True
            End If
        End Function

        ''' <summary>
        ''' Tries to get the reference value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="column">Column that specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the reference value list object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no reference value list.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a reference value list; otherwise False.</returns>
        Public Function TryGetReferenceValueList(column As ColumnBase, ByRef value As ReferenceValueList) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' A Nothing column throws; lookup misses return False.
            If Not Me.TryGetCellValue(column, cellValue) Then Return False

            Return TryGetReferenceValueList(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the reference value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnKey">Key which specifies the column where the cell exists</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the reference value list object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no reference value list.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a reference value list; otherwise False.</returns>
        Public Function TryGetReferenceValueList(columnKey As Identification.ColumnKey, ByRef value As ReferenceValueList) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' An invalid ColumnKey throws before the cell is read.
            If Not Me.TryGetCellValue(columnKey, cellValue) Then Return False

            Return TryGetReferenceValueList(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the reference value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentity">Identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the reference value list object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no reference value list.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a reference value list; otherwise False.</returns>
        Public Function TryGetReferenceValueList(columnIdentity As Identification.IdentityBase, ByRef value As ReferenceValueList) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' A Nothing identity throws; an unknown one returns False.
            If Not Me.TryGetCellValue(columnIdentity, cellValue) Then Return False

            Return TryGetReferenceValueList(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the reference value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentityKey">The key of the identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the reference value list object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no reference value list.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a reference value list; otherwise False.</returns>
        Public Function TryGetReferenceValueList(columnIdentityKey As Identification.IdentityKey, ByRef value As ReferenceValueList) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' An invalid IdentityKey throws; an unknown one returns False.
            If Not Me.TryGetCellValue(columnIdentityKey, cellValue) Then Return False

            Return TryGetReferenceValueList(cellValue, value)
        End Function

        ''' <summary>
        ''' Tries to get the reference value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey">Source key of the identity of the column which specifies the cell</param>
        ''' <param name="value">Referenced parameter that receives the value. After calling this method, the parameter will receive the reference value list object of the cell or nothing if the value will be undefined, no cell exists at the specified column or the cell contains no reference value list.</param>
        ''' <returns>Returns True, if the cell exists, has a valid (or undefined) value and contains a reference value list; otherwise False.</returns>
        Public Function TryGetReferenceValueList(columnIdentitySourceKey As String, ByRef value As ReferenceValueList) As Boolean
            Dim cellValue As CellValueBase

            cellValue = Nothing
            ' A Nothing or empty source key throws; an unmatched one returns False.
            If Not Me.TryGetCellValue(columnIdentitySourceKey, cellValue) Then Return False

            Return TryGetReferenceValueList(cellValue, value)
        End Function

#End Region

#Region "TryGetReferencedRows"
        ''' <summary>
        ''' Multi-valued counterpart of TryGetReferencedRow. It reads the cell's ReferenceValueList
        ''' and has the model helper turn it into a RowCollection. It returns False if the cell
        ''' holds no list or the helper reports failure; how dangling entries inside the list are
        ''' treated is decided by TryGetTableRows. rows is written only on success.
        ''' </summary>
        Public Function TryGetReferencedRows(column As ColumnBase, ByRef rows As RowCollection) As Boolean
            Dim refValues As ReferenceValueList
            Dim refRows As RowCollection

            refValues = Nothing
            ' A single ReferenceValue does not match here; it is read with TryGetReferencedRow
            ' instead.
            If Not Me.TryGetReferenceValueList([column], refValues) Then Return False

            refRows = Nothing
            ' Resolution is delegated to the model helper; a False from it aborts the whole call.
            If Not Me._parentRow.Model.Helper.TryGetTableRows(refValues, refRows) Then Return False

            ' Copied from the local only on success, so the caller's rows survives any failure
            ' unchanged.
            rows = refRows
            Return True
        End Function

        Public Function TryGetReferencedRows(columnKey As Identification.ColumnKey, ByRef rows As RowCollection) As Boolean
            Dim refValues As ReferenceValueList
            Dim refRows As RowCollection

            refValues = Nothing
            ' An invalid ColumnKey throws here rather than returning False.
            If Not Me.TryGetReferenceValueList(columnKey, refValues) Then Return False

            refRows = Nothing
            ' A False from the helper fails the whole call, with rows untouched.
            If Not Me._parentRow.Model.Helper.TryGetTableRows(refValues, refRows) Then Return False

            rows = refRows
            Return True
        End Function

        Public Function TryGetReferencedRows(columnIdentity As Identification.IdentityBase, ByRef rows As RowCollection) As Boolean
            Dim refValues As ReferenceValueList
            Dim refRows As RowCollection

            refValues = Nothing
            ' A Nothing identity throws; an identity without a column returns False.
            If Not Me.TryGetReferenceValueList(columnIdentity, refValues) Then Return False

            refRows = Nothing
            ' Resolution is delegated to the model helper, as in the ColumnBase form.
            If Not Me._parentRow.Model.Helper.TryGetTableRows(refValues, refRows) Then Return False

            rows = refRows
            Return True
        End Function

        Public Function TryGetReferencedRows(columnIdentityKey As Identification.IdentityKey, ByRef rows As RowCollection) As Boolean
            Dim refValues As ReferenceValueList
            Dim refRows As RowCollection

            refValues = Nothing
            ' An invalid IdentityKey throws; an unknown one returns False.
            If Not Me.TryGetReferenceValueList(columnIdentityKey, refValues) Then Return False

            refRows = Nothing
            ' The helper decides success for the whole list at once.
            If Not Me._parentRow.Model.Helper.TryGetTableRows(refValues, refRows) Then Return False

            rows = refRows
            Return True
        End Function

        Public Function TryGetReferencedRows(columnIdentitySourceKey As String, ByRef rows As RowCollection) As Boolean
            Dim refValues As ReferenceValueList
            Dim refRows As RowCollection

            refValues = Nothing
            ' A Nothing or empty source key throws ArgumentException.
            If Not Me.TryGetReferenceValueList(columnIdentitySourceKey, refValues) Then Return False

            refRows = Nothing
            ' Both the list read and its resolution must succeed before rows is set.
            If Not Me._parentRow.Model.Helper.TryGetTableRows(refValues, refRows) Then Return False

            rows = refRows
            Return True
        End Function
#End Region

#Region "GetReferenceValueList"

        ''' <summary>
        ''' Yields Nothing for a single ReferenceValue and for any other type; the list entries are
        ''' not resolved.
        ''' </summary>
        Private Function GetReferenceValueList(value As CellValueBase) As ReferenceValueList
            Return TryCast(value, ReferenceValueList)
        End Function

        ''' <summary>
        ''' Gets the reference value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="column">Column that specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no reference value list.</returns>
        Public Function GetReferenceValueList(column As ColumnBase) As ReferenceValueList
            Dim value As CellValueBase

            ' Nothing covers every lookup miss before the type test.
            value = Me.GetCellValue(column)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetReferenceValueList(value)
        End Function

        ''' <summary>
        ''' Gets the reference value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnKey">Key which specifies the column where the cell exists</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no reference value list.</returns>
        Public Function GetReferenceValueList(columnKey As Identification.ColumnKey) As ReferenceValueList
            Dim value As CellValueBase

            value = Me.GetCellValue(columnKey)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetReferenceValueList(value)
        End Function

        ''' <summary>
        ''' Gets the reference value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentity">Identity of the column which specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no reference value list.</returns>
        Public Function GetReferenceValueList(columnIdentity As Identification.IdentityBase) As ReferenceValueList
            Dim value As CellValueBase

            value = Me.GetCellValue(columnIdentity)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetReferenceValueList(value)
        End Function

        ''' <summary>
        ''' Gets the reference value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentityKey">The key of the identity of the column which specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no reference value list.</returns>
        Public Function GetReferenceValueList(columnIdentityKey As Identification.IdentityKey) As ReferenceValueList
            Dim value As CellValueBase

            value = Me.GetCellValue(columnIdentityKey)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetReferenceValueList(value)
        End Function

        ''' <summary>
        ''' Gets the reference value list of a cell in a specific column.
        ''' </summary>
        ''' <param name="columnIdentitySourceKey">Source key of the identity of the column which specifies the cell</param>
        ''' <returns>Value of the cell or nothing if no cell exists at the specified column or the cell contains no reference value list.</returns>
        Public Function GetReferenceValueList(columnIdentitySourceKey As String) As ReferenceValueList
            Dim value As CellValueBase

            value = Me.GetCellValue(columnIdentitySourceKey)
            If (value Is Nothing) Then Return Nothing

            Return Me.GetReferenceValueList(value)
        End Function
#End Region

#End Region

        ''' <summary>
        ''' Removes the cell in a specific column.
        ''' </summary>
        ''' <param name="columnKey">Key of the column where the cell should be removed</param>
        ''' <returns>Returns True if a cell has been removed; otherwise False</returns>
        Public Function RemoveCell(columnKey As String) As Boolean
            ' The string is resolved with the same String indexer of Columns that the source-key
            ' overloads use, so it takes the same kind of string as they do. Unlike those
            ' overloads, it has no IsNullOrEmpty check of its own. The cell's status is not
            ' consulted, so a cell in any status can be removed.
            Dim column As ColumnBase

            column = _parentRow.Table.Columns(columnKey)
            ' No column under that string means there is nothing to remove, and the method reports
            ' False without touching Cells.
            If column Is Nothing Then Return False

            ' Removes by the found column's Key, not by the string passed in. The Boolean returned
            ' is whatever Cells.Remove reports for that key.
            Return _parentRow.Cells.Remove(column.Key)
        End Function

#End Region

#Region "Disposing"

        ''' <summary>
        ''' Becomes True only inside Dispose and is never reset. The accessors do not read it, so
        ''' code that may hold a disposed helper has to check it itself.
        ''' </summary>
        Public ReadOnly Property IsDisposed As Boolean

        ''' <summary>
        ''' Friend, so only code in this assembly disposes the helper. A second call returns at
        ''' once, so repeated disposal has no further effect.
        ''' </summary>
        Friend Sub Dispose()
            If Me.IsDisposed Then Exit Sub

            ' Drops the link to the row. Every accessor in this class reaches through _parentRow
            ' and none of them checks IsDisposed, so no accessor may be called after this point.
            _parentRow = Nothing
            ' _IsDisposed is the backing field of the ReadOnly auto-property IsDisposed. Writing
            ' it is how the property changes after construction, and it is set only after the row
            ' link is cleared.
            _IsDisposed = True
        End Sub

#End Region

    End Class
End Namespace
