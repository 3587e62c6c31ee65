' Reads one row's cell values for a column given in any of five forms: a column object, a column
' key, an identity object, an identity key or a source-key string. Each form is validated,
' resolved against the parent table's columns and reduced to an integer column index. The index
' overload then reads the row's cell and reports a value only when the cell's status is Available.
' GetCellValue wraps the Try pattern into a return that is Nothing on a miss. The string accessors
' sit on top, either converting any value to a string or accepting only values that already hold a
' StringValue.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModel.Helpers
    
    Partial Public NotInheritable Class RowHelper

        ''' <summary>
        ''' Assigned in the constructor. Every lookup reads cells from this row or columns from its
        ''' parent table, so one helper answers for exactly one row.
        ''' </summary>
        Private _parentRow As Row

        Private discarded As Boolean

#Region "Ctor"

        ''' <summary>
        ''' Friend, so helpers are created only inside this assembly. The row is stored as given and
        ''' is first used when a lookup runs.
        ''' </summary>
        Friend Sub New(ByVal parentRow As Row)
            _parentRow = parentRow
        End Sub

#End Region

#Region "TryGetValue"

        ''' <summary>
        ''' A null column throws ArgumentNullException. Otherwise the column is turned into a key
        ''' value by GetColumnKeyValue, and the lookup continues through the other TryGetCellValue
        ''' overloads.
        ''' </summary>
        Public Function TryGetCellValue(ByVal column As ColumnBase, ByRef value As CellValueBase) As Boolean
            If column Is Nothing Then
                Throw New ArgumentNullException(NameOf(column), "Nelze zjistit hodnotu buňky, vstupní parametr je null")
            End If

            Return TryGetCellValue(GetColumnKeyValue(column), value)
        End Function

        ''' <summary>
        ''' The key must report IsValid or ArgumentException is thrown. Its Value is then used
        ''' directly as the index into the row's cells, so a key with Value 3 reads the cell that
        ''' GetCell returns for index 3.
        ''' </summary>
        Public Function TryGetCellValue(ByVal columnKey As ColumnKey, ByRef value As CellValueBase) As Boolean
            If Not columnKey.IsValid Then
                Throw New ArgumentException("Nelze zjistit identitu sloupce. Hodnota klíče je null nebo se rovná 0.", NameOf(columnKey))
            End If

            Return TryGetCellValue(columnKey.Value, value)
        End Function

        ''' <summary>
        ''' The overload the others reach. It returns True and sets cellValue only when GetCell
        ''' finds a cell at the index and that cell's status is Available. A missing cell and an
        ''' unavailable cell both return False, and cellValue keeps whatever the caller passed in.
        ''' Callers should therefore initialise it before the call, as GetCellValue does with
        ''' Nothing.
        ''' </summary>
        Friend Function TryGetCellValue(ByVal columnIndex As Integer, ByRef cellValue As CellValueBase) As Boolean
            Dim cell As Cell = GetCell(GetCells(_parentRow), columnIndex)

            If cell IsNot Nothing Then
                If GetCellStatus(cell) = CellStatus.Available Then
                    cellValue = GetValueOfCell(cell)
                    Return True
                End If

                Return False
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' A null identity throws. A non-null identity whose key matches none of the parent table's
        ''' columns returns False without throwing. A match is converted to its column key and read
        ''' like any other key.
        ''' </summary>
        Public Function TryGetCellValue(ByVal columnIdentity As IdentityBase, ByRef value As CellValueBase) As Boolean
            If columnIdentity Is Nothing Then
                Throw New ArgumentNullException(NameOf(columnIdentity), "Nelze zjistit identitu sloupce. Vstupní parametr je null")
            Else
                Dim column As ColumnBase = FindColumnByIdentityKey(GetColumns(GetParentTable(_parentRow)),
                                                                   GetIdentityKey(columnIdentity))

                If column IsNot Nothing Then
                    Return TryGetCellValue(GetColumnKey(column), value)
                End If
            End If

            Return False
        End Function

        ''' <summary>
        ''' Same lookup as the identity overload, but the key is supplied directly. An invalid key
        ''' throws ArgumentException instead of returning False.
        ''' </summary>
        Public Function TryGetCellValue(ByVal columnIdentityKey As IdentityKey, ByRef value As CellValueBase) As Boolean
            If Not columnIdentityKey.IsValid Then
                Throw New ArgumentException("Nelze zjistit identitu sloupce. " &
                                            "Klíč nemá hodnotu nebo jeho hodnota je 0.", NameOf(columnIdentityKey))
            Else
                Dim column As ColumnBase =
                    FindColumnByIdentityKey(GetColumns(GetParentTable(_parentRow)), columnIdentityKey)

                If column IsNot Nothing Then
                    Return TryGetCellValue(GetColumnKey(column), value)
                End If
            End If

            Return False
        End Function

        ''' <summary>
        ''' A null or empty source key throws. Otherwise the parent table's columns are searched by
        ''' source key, and no match returns False.
        ''' </summary>
        Public Function TryGetCellValue(ByVal columnIdentitySourceKey As String, ByRef value As CellValueBase) As Boolean
            If String.IsNullOrEmpty(columnIdentitySourceKey) Then
                Throw New ArgumentException("Nelze zjistit identitu sloupce. " &
                                            "Klíč je buď null nebo prázdný řetězec.", NameOf(columnIdentitySourceKey))
            Else
                Dim column As ColumnBase =
                    FindColumnBySourceKey(GetColumns(GetParentTable(_parentRow)), columnIdentitySourceKey)

                If column IsNot Nothing Then
                    Return TryGetCellValue(GetColumnKey(column), value)
                End If
            End If

            Return False
        End Function

#End Region

#Region "GetValue"

        ''' <summary>
        ''' The GetCellValue overloads return Nothing for a missing or unavailable cell. Argument
        ''' checks are not suppressed: a null column, invalid key or empty source key still throws
        ''' from the Try overload.
        ''' </summary>
        Public Function GetCellValue(ByVal column As ColumnBase) As CellValueBase
            Dim value As CellValueBase = Nothing

            TryGetCellValue(column, value)

            Return value
        End Function

        Public Function GetCellValue(ByVal columnKey As ColumnKey) As CellValueBase
            Dim value As CellValueBase = Nothing

            TryGetCellValue(columnKey, value)

            Return value
        End Function

        Public Function GetCellValue(ByVal columnIdentity As IdentityBase) As CellValueBase
            Dim value As CellValueBase = Nothing

            TryGetCellValue(columnIdentity, value)

            Return value
        End Function

        Public Function GetCellValue(ByVal columnIdentityKey As IdentityKey) As CellValueBase
            Dim value As CellValueBase = Nothing

            TryGetCellValue(columnIdentityKey, value)

            Return value
        End Function

        Public Function GetCellValue(ByVal columnIdentitySourceKey As String) As CellValueBase
            Dim value As CellValueBase = Nothing

            TryGetCellValue(columnIdentitySourceKey, value)

            Return value
        End Function

#End Region

#Region "GetString"

        ''' <summary>
        ''' Gives Nothing for any value that is not a StringValue, including Nothing itself, because
        ''' TypeOf is False for Nothing.
        ''' </summary>
        Private Function GetStringOrNothing(ByVal cellValue As CellValueBase) As String
            If TypeOf cellValue Is StringValue Then
                Return GetStringOf(DirectCast(cellValue, StringValue))
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Any available value, whatever its type, is passed through ToStringValue before
        ''' GetStringOf. This differs from TryGetString, which succeeds only when the cell already
        ''' holds a StringValue.
        ''' </summary>
        Public Function GetString(ByVal column As ColumnBase) As String
            Dim cell = GetCellValue(column)

            If cell IsNot Nothing Then
                Return GetStringOf(ToStringValue(cell))
            Else
                Return Nothing
            End If
        End Function

        Public Function GetString(ByVal columnKey As ColumnKey) As String
            Dim cell = GetCellValue(columnKey)

            If cell IsNot Nothing Then
                Return GetStringOf(ToStringValue(cell))
            Else
                Return Nothing
            End If
        End Function

        Public Function GetString(ByVal columnIdentity As IdentityBase) As String
            Dim cell = GetCellValue(columnIdentity)

            If cell IsNot Nothing Then
                Return GetStringOf(ToStringValue(cell))
            Else
                Return Nothing
            End If
        End Function

        Public Function GetString(ByVal columnIdentityKey As IdentityKey) As String
            Dim cell = GetCellValue(columnIdentityKey)

            If cell IsNot Nothing Then
                Return GetStringOf(ToStringValue(cell))
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Same pattern as the other GetString overloads. Nothing is returned only when the cell
        ''' lookup yields no value.
        ''' </summary>
        Public Function GetString(ByVal columnIdentitySourceKey As String) As String
            Dim cell = GetCellValue(columnIdentitySourceKey)

            If cell IsNot Nothing Then
                Return GetStringOf(ToStringValue(cell))
            End If

            Return Nothing
        End Function

#End Region

#Region "TryGetString"

        ''' <summary>
        ''' Succeeds only when the cell is available and its value is already a StringValue, and
        ''' nothing is converted. On False, value is left exactly as the caller passed it.
        ''' </summary>
        Public Function TryGetString(ByVal column As ColumnBase, ByRef value As String) As Boolean
            Dim stringValue As StringValue = Nothing
            Dim result As Boolean

            If TryGetStringValue(column, stringValue) Then
                value = GetStringOf(stringValue)
                result = True
            Else
                result = False
            End If

            Return result
        End Function

        Public Function TryGetString(ByVal columnKey As ColumnKey, ByRef value As String) As Boolean
            Dim stringValue As StringValue = Nothing
            Dim result As Boolean

            If TryGetStringValue(columnKey, stringValue) Then
                value = GetStringOf(stringValue)
                result = True
            Else
                result = False
            End If

            Return result
        End Function

        Public Function TryGetString(ByVal columnIdentity As IdentityBase, ByRef value As String) As Boolean
            Dim stringValue As StringValue = Nothing
            Dim result As Boolean

            If TryGetStringValue(columnIdentity, stringValue) Then
                value = GetStringOf(stringValue)
                result = True
            Else
                result = False
            End If

            Return result
        End Function

        Public Function TryGetString(ByVal columnIdentityKey As IdentityKey, ByRef value As String) As Boolean
            Dim stringValue As StringValue = Nothing
            Dim result As Boolean

            If TryGetStringValue(columnIdentityKey, stringValue) Then
                value = GetStringOf(stringValue)
                result = True
            Else
                result = False
            End If

            Return result
        End Function

        Public Function TryGetString(ByVal columnIdentitySourceKey As String, ByRef value As String) As Boolean
            Dim stringValue As StringValue = Nothing
            Dim result As Boolean

            If TryGetStringValue(columnIdentitySourceKey, stringValue) Then
                value = GetStringOf(stringValue)
                result = True
            Else
                result = False
            End If

            Return result
        End Function

#End Region

#Region "TryGetStringValue"

        ''' <summary>
        ''' A Nothing cell value fails the TypeOf test, so it returns False and leaves stringValue
        ''' untouched.
        ''' </summary>
        Private Function TryCastStringValue(ByVal cellValue As CellValueBase, ByRef stringValue As StringValue) As Boolean
            If TypeOf cellValue Is StringValue Then
                stringValue = DirectCast(cellValue, StringValue)
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Combines two failures into one False: the cell lookup missing and the value having
        ''' another type. Callers cannot tell the two cases apart.
        ''' </summary>
        Public Function TryGetStringValue(ByVal column As ColumnBase, ByRef value As StringValue) As Boolean
            Dim cellValue As CellValueBase = Nothing

            If TryGetCellValue(column, cellValue) Then
                Return TryCastStringValue(cellValue, value)
            End If

            Return False
        End Function

        ''' <summary>
        ''' Same as the column overload. An invalid key still throws from TryGetCellValue rather
        ''' than returning False.
        ''' </summary>
        Public Function TryGetStringValue(ByVal columnKey As ColumnKey, ByRef value As StringValue) As Boolean
            Dim cellValue As CellValueBase = Nothing

            If TryGetCellValue(columnKey, cellValue) Then
                Return TryCastStringValue(cellValue, value)
            End If

            Return False
        End Function

#End Region

    End Class
End Namespace
