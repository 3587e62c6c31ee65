' Adds cells to a row's cell collection, either from a typed value wrapper, from a status record,
' or from raw binary data. The wrapper-based Add and AddUnsafe methods check the runtime type of
' the value and forward it to a typed overload: scalar string, double, integer, logical and
' boolean wrappers are unwrapped to their Value, while list, measure, reference, binary and
' date/time wrappers are passed as objects. Checked paths resolve the column from a key through
' PreCheckAddCell and pass True to SetCell. Unsafe paths take a ColumnBase directly and pass
' False.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Exceptions
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Interfaces
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Utils
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Collections
Imports Belritro.Simplebim.Developer.Core.DataCube.Enums
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Interfaces

Namespace DataModel

    Partial Public MustInherit Class RowCellCollection
        Implements IEnumerable(Of Cell)

#Region "Basic Typed Add Cell Methods - Added type invariance"

        ''' <summary>
        ''' CheckDisposed runs before any dispatch, and Select Case True takes the first matching
        ''' TypeOf branch. A value of an unlisted type, or Nothing (TypeOf on Nothing is False),
        ''' falls to Case Else, so nothing is added and Nothing is returned.
        ''' </summary>
        Public Function Add(key As ColumnKey, value As CellValueBase, typeName As String) As Cell
            Dim cell As Cell = Nothing
            CheckDisposed()
            Select Case True
                Case TypeOf value Is StringValue
                    cell = Me.Add(key, CType(value, StringValue).Value, typeName)
                Case TypeOf value Is StringValueList
                    cell = Me.Add(key, CType(value, StringValueList), typeName)
                Case TypeOf value Is DoubleValue
                    cell = Me.Add(key, CType(value, DoubleValue).Value, typeName)
                Case TypeOf value Is DoubleValueList
                    cell = Me.Add(key, CType(value, DoubleValueList), typeName)
                Case TypeOf value Is IntegerValue
                    cell = Me.Add(key, CType(value, IntegerValue).Value, typeName)
                Case TypeOf value Is IntegerValueList
                    cell = Me.Add(key, CType(value, IntegerValueList), typeName)
                Case TypeOf value Is MeasureValue
                    cell = Me.Add(key, CType(value, MeasureValue), typeName)
                Case TypeOf value Is MeasureValueList
                    cell = Me.Add(key, CType(value, MeasureValueList), typeName)
                Case TypeOf value Is LogicalValue
                    cell = Me.Add(key, CType(value, LogicalValue).Value, typeName)
                Case TypeOf value Is LogicalValueList
                    cell = Me.Add(key, CType(value, LogicalValueList), typeName)
                Case TypeOf value Is BooleanValue
                    cell = Me.Add(key, CType(value, BooleanValue).Value, typeName)
                Case TypeOf value Is BooleanValueList
                    cell = Me.Add(key, CType(value, BooleanValueList), typeName)
                Case TypeOf value Is ReferenceValue
                    cell = Me.Add(key, CType(value, ReferenceValue), typeName)
                Case TypeOf value Is ReferenceValueList
                    cell = Me.Add(key, CType(value, ReferenceValueList), typeName)
                Case TypeOf value Is BinaryValue
                    cell = Me.Add(key, CType(value, BinaryValue), typeName)
                Case TypeOf value Is DateValue
                    cell = Me.Add(key, CType(value, DateValue), typeName)
                Case TypeOf value Is DateTimeValue
                    cell = Me.Add(key, CType(value, DateTimeValue), typeName)
                Case TypeOf value Is TimeOfDayValue
                    cell = Me.Add(key, CType(value, TimeOfDayValue), typeName)

                ' Callers must check for a Nothing result here, because an unrecognised value type
                ' is ignored rather than raising an error.
                Case Else
                    cell = Nothing
            End Select
            Return cell
        End Function

        ''' <summary>
        ''' Passes Nothing as the type name, so the cell gets no explicit type name.
        ''' </summary>
        Public Function AddUnsafe(column As ColumnBase, value As CellValueBase) As Cell
            Return AddUnsafe(column, value, Nothing)
        End Function

        ''' <summary>
        ''' Uses the same branch order as the key-based Add but targets AddUnsafe overloads, which
        ''' take the column object directly. For binary data, that overload skips PreCheckAddCell
        ''' and the column type and aggregation checks.
        ''' </summary>
        Public Function AddUnsafe(column As ColumnBase, value As CellValueBase, typeName As String) As Cell
            Dim cell As Cell = Nothing
            CheckDisposed()
            Select Case True
                Case TypeOf value Is StringValue
                    cell = AddUnsafe(column, CType(value, StringValue).Value, typeName)
                Case TypeOf value Is StringValueList
                    cell = AddUnsafe(column, CType(value, StringValueList), typeName)
                Case TypeOf value Is DoubleValue
                    cell = AddUnsafe(column, CType(value, DoubleValue).Value, typeName)
                Case TypeOf value Is DoubleValueList
                    cell = AddUnsafe(column, CType(value, DoubleValueList), typeName)
                Case TypeOf value Is IntegerValue
                    cell = AddUnsafe(column, CType(value, IntegerValue).Value, typeName)
                Case TypeOf value Is IntegerValueList
                    cell = AddUnsafe(column, CType(value, IntegerValueList), typeName)
                Case TypeOf value Is MeasureValue
                    cell = AddUnsafe(column, (CType(value, MeasureValue)), typeName)
                Case TypeOf value Is MeasureValueList
                    cell = AddUnsafe(column, CType(value, MeasureValueList), typeName)
                Case TypeOf value Is LogicalValue
                    cell = AddUnsafe(column, CType(value, LogicalValue).Value, typeName)
                Case TypeOf value Is LogicalValueList
                    cell = AddUnsafe(column, CType(value, LogicalValueList), typeName)
                Case TypeOf value Is BooleanValue
                    cell = AddUnsafe(column, CType(value, BooleanValue).Value, typeName)
                Case TypeOf value Is BooleanValueList
                    cell = AddUnsafe(column, CType(value, BooleanValueList), typeName)
                Case TypeOf value Is ReferenceValue
                    cell = AddUnsafe(column, CType(value, ReferenceValue), typeName)
                Case TypeOf value Is ReferenceValueList
                    cell = AddUnsafe(column, CType(value, ReferenceValueList), typeName)
                Case TypeOf value Is BinaryValue
                    cell = AddUnsafe(column, CType(value, BinaryValue), typeName)
                Case TypeOf value Is DateValue
                    cell = AddUnsafe(column, CType(value, DateValue), typeName)
                Case TypeOf value Is DateTimeValue
                    cell = AddUnsafe(column, CType(value, DateTimeValue), typeName)
                Case TypeOf value Is TimeOfDayValue
                    cell = AddUnsafe(column, CType(value, TimeOfDayValue), typeName)

                Case Else
                    cell = Nothing
            End Select
            Return cell
        End Function
#End Region


#Region "Status cell"
        ''' <summary>
        ''' Turns a CellData record into a cell according to its status. Unavailable removes any
        ''' existing cell for the key and returns Nothing. Available adds item.Value through the
        ''' wrapper dispatch, so an unrecognised value type also returns Nothing. Every other status
        ''' produces a value-less status cell that carries item.TypeName.
        ''' </summary>
        Public Function Add(key As ColumnKey, item As CellData) As Cell

            Dim statusCell As Cell
            Dim cell As Cell
            CheckDisposed()

            Select Case True
                ' For example, a record with Status = Unavailable calls Remove(key) and never
                ' creates a cell, so the row ends up with no entry for that column.
                Case item.Status = CellStatus.Unavailable
                    Me.Remove(key)
                    statusCell = Nothing
                Case item.Status = CellStatus.Available
                    cell = Add(key, item.Value, item.TypeName)
                    statusCell = cell
                ' Available is handled above, so InternalAdd's check against Available cannot fire
                ' on this branch.
                Case Else
                    cell = Add(key, item.Status, item.TypeName)
                    statusCell = cell
            End Select

            Return statusCell
        End Function

        ''' <summary>
        ''' Status cell without a type name; key.Value is the integer column key that InternalAdd
        ''' expects.
        ''' </summary>
        Public Function Add(key As ColumnKey, status As CellStatus) As Cell
            Return Me.InternalAdd(key.Value, status, Nothing)
        End Function

        Public Function Add(key As ColumnKey, status As CellStatus, typeName As String) As Cell
            Return Me.InternalAdd(key.Value, status, typeName)
        End Function

        ''' <summary>
        ''' PreCheckAddCell runs before the status test, so a key that does not resolve to a valid
        ''' column fails there before the Available check is reached. Passing Available throws
        ''' ArgumentException, because an available cell needs a value and this path creates none.
        ''' </summary>
        Friend Function InternalAdd(columnKey As Integer, status As CellStatus, typeName As String) As Cell
            Dim column As ColumnBase = Nothing
            column = Me.PreCheckAddCell(columnKey)
            If status = CellStatus.Available Then
                Throw New ArgumentException("Status cell cannot be available")
            End If
            ' The cell is built from the status alone, bound to the row's parent and the resolved
            ' column.
            Dim cell As New Cell(status, Me.Parent, column)
            ' A type name is set only when it is non-empty, so Nothing and "" both leave the
            ' cell's type name untouched.
            If Not String.IsNullOrEmpty(typeName) Then
                cell.SetTypeName(typeName)
            End If
            Me.SetCell(cell, True)
            Return cell
        End Function
#End Region

#Region "Add Cell Methods For Primitive Value"

        ''' <summary>
        ''' Binary add without a type name; forwards Nothing so the three-argument overload skips
        ''' SetTypeName.
        ''' </summary>
        Public Function Add(key As ColumnKey, value As Collections.ContiguousByteArray) As Cell
            Return Me.Add(key, value, Nothing)
        End Function

        ''' <summary>
        ''' Validated binary add: it resolves the column from the key, requires both a Binary column
        ''' type and Single aggregation, wraps the bytes in a BinaryValue, and stores the cell
        ''' through SetCell with True.
        ''' </summary>
        Public Function Add(key As ColumnKey, value As Collections.ContiguousByteArray, typeName As String) As Cell
            Dim cell As Cell
            Dim column As ColumnBase                = Nothing
            Dim customCellvalue As BinaryValue      = Nothing

            column = Me.PreCheckAddCell(key.Value)

            ' For example, a key whose column has any other type throws ArgumentException, and the
            ' message includes that type's name.
            If column.ColumnType <> ColumnType.Binary Then
                Throw New ArgumentException("Column must be binary type, type is " & column.ColumnType.ToString)
            End If

            ' A single byte array is one value, so a column with any aggregation other than Single
            ' is rejected, even when its type is Binary.
            If column.AggregationType <> AggregationType.Single Then
                Throw New ArgumentException("Column must be single aggregation, aggregation is " & column.AggregationType.ToString)
            End If

            customCellvalue = New BinaryValue(value)
            cell = New Cell(customCellvalue, Me.Parent, column)
            If Not String.IsNullOrEmpty(typeName) Then
                cell.SetTypeName(typeName)
            End If
            Me.SetCell(cell, True)
            Return cell
        End Function

        ''' <summary>
        ''' Unsafe binary add without a type name.
        ''' </summary>
        Public Function AddUnsafe(column As ColumnBase, value As Collections.ContiguousByteArray) As Cell
            Return AddUnsafe(column, value, Nothing)
        End Function

        ''' <summary>
        ''' Skips PreCheckAddCell and both column checks, so the caller must supply a column that is
        ''' already known to be binary and single-aggregation. The cell is stored through SetCell
        ''' with False instead of True.
        ''' </summary>
        Public Function AddUnsafe(column As ColumnBase, value As Collections.ContiguousByteArray, typeName As String) As Cell
            Dim cell As Cell
            Dim customCellvalue As BinaryValue
            customCellvalue = New BinaryValue(value)
            cell = New Cell(customCellvalue, Me.Parent, column)
            If Not String.IsNullOrEmpty(typeName) Then
                cell.SetTypeName(typeName)
            End If
            Me.SetCell(cell, False)
            Return cell
        End Function

        ''' <summary>
        ''' Boolean add without a type name; forwards Nothing to the overload that also takes a type
        ''' name.
        ''' </summary>
        Public Function Add(key As ColumnKey, value As Boolean) As Cell
            Return Me.Add(key, value, Nothing)
        End Function

#End Region


    End Class

End Namespace
