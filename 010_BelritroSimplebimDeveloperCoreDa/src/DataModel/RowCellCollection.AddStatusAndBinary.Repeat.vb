' Adds cells to a row's cell collection, either from a column key that GetColumn resolves to a
' column or, on the Unsafe paths, from a column object passed in directly. Generic CellValueBase
' and CellData inputs are routed by runtime type or by status to typed overloads. Status-only
' cells and binary cells are built here. Each creates a Cell bound to Me.Parent and the column,
' sets the type name when one is given, then registers the cell through UpdateReferences: with
' True on the key-based paths and False on the Unsafe one.
Imports Belritro.Simplebim.Developer.Core.DataCube.Collections
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModel
    Partial Public MustInherit Class RowCellCollection

        Implements IEnumerable(Of Cell)

#Region "Add value with a column key"
        ''' <summary>
        ''' Picks the typed overload from the runtime type of value, testing in the listed order so
        ''' the first match wins. String, double, integer, logical and boolean wrappers are
        ''' unwrapped to their Value first, while the other types are passed whole. A value of none
        ''' of these types, or Nothing, fails every TypeOf test, and the method returns Nothing
        ''' without adding a cell.
        ''' </summary>
        Public Function Add(key As ColumnKey, value As CellValueBase, typeName As String) As Cell
            CheckDisposed()
            If TypeOf value Is StringValue Then Return Add(key, DirectCast(value, StringValue).Value, typeName)
            If TypeOf value Is StringValueList Then Return Add(key, DirectCast(value, StringValueList), typeName)
            If TypeOf value Is DoubleValue Then Return Add(key, DirectCast(value, DoubleValue).Value, typeName)
            If TypeOf value Is DoubleValueList Then Return Add(key, DirectCast(value, DoubleValueList), typeName)
            If TypeOf value Is IntegerValue Then Return Add(key, DirectCast(value, IntegerValue).Value, typeName)
            If TypeOf value Is IntegerValueList Then Return Add(key, DirectCast(value, IntegerValueList), typeName)
            If TypeOf value Is MeasureValue Then Return Add(key, DirectCast(value, MeasureValue), typeName)
            If TypeOf value Is MeasureValueList Then Return Add(key, DirectCast(value, MeasureValueList), typeName)
            If TypeOf value Is LogicalValue Then Return Add(key, DirectCast(value, LogicalValue).Value, typeName)
            If TypeOf value Is LogicalValueList Then Return Add(key, DirectCast(value, LogicalValueList), typeName)
            If TypeOf value Is BooleanValue Then Return Add(key, DirectCast(value, BooleanValue).Value, typeName)
            If TypeOf value Is BooleanValueList Then Return Add(key, DirectCast(value, BooleanValueList), typeName)
            If TypeOf value Is ReferenceValue Then Return Add(key, DirectCast(value, ReferenceValue), typeName)
            If TypeOf value Is ReferenceValueList Then Return Add(key, DirectCast(value, ReferenceValueList), typeName)
            If TypeOf value Is BinaryValue Then Return Add(key, DirectCast(value, BinaryValue), typeName)
            If TypeOf value Is DateValue Then Return Add(key, DirectCast(value, DateValue), typeName)
            If TypeOf value Is DateTimeValue Then Return Add(key, DirectCast(value, DateTimeValue), typeName)
            If TypeOf value Is TimeOfDayValue Then Return Add(key, DirectCast(value, TimeOfDayValue), typeName)
            Return Nothing
        End Function
#End Region

        ''' <summary>
        ''' Same as the three-argument form, with Nothing as the type name.
        ''' </summary>
        Public Function AddUnsafe(column As ColumnBase, value As CellValueBase) As Cell
            Return AddUnsafe(column, value, Nothing)
        End Function

        ''' <summary>
        ''' Mirrors the key-based dispatcher test for test, but hands the column object straight to
        ''' the AddUnsafe overloads, so no key lookup happens here. Unmatched or Nothing values
        ''' again yield Nothing.
        ''' </summary>
        Public Function AddUnsafe(column As ColumnBase, value As CellValueBase, typeName As String) As Cell
            CheckDisposed()
            If TypeOf value Is StringValue Then Return AddUnsafe(column, DirectCast(value, StringValue).Value, typeName)
            If TypeOf value Is StringValueList Then Return AddUnsafe(column, DirectCast(value, StringValueList), typeName)
            If TypeOf value Is DoubleValue Then Return AddUnsafe(column, DirectCast(value, DoubleValue).Value, typeName)
            If TypeOf value Is DoubleValueList Then Return AddUnsafe(column, DirectCast(value, DoubleValueList), typeName)
            If TypeOf value Is IntegerValue Then Return AddUnsafe(column, DirectCast(value, IntegerValue).Value, typeName)
            If TypeOf value Is IntegerValueList Then Return AddUnsafe(column, DirectCast(value, IntegerValueList), typeName)
            If TypeOf value Is MeasureValue Then Return AddUnsafe(column, DirectCast(value, MeasureValue), typeName)
            If TypeOf value Is MeasureValueList Then Return AddUnsafe(column, DirectCast(value, MeasureValueList), typeName)
            If TypeOf value Is LogicalValue Then Return AddUnsafe(column, DirectCast(value, LogicalValue).Value, typeName)
            If TypeOf value Is LogicalValueList Then Return AddUnsafe(column, DirectCast(value, LogicalValueList), typeName)
            If TypeOf value Is BooleanValue Then Return AddUnsafe(column, DirectCast(value, BooleanValue).Value, typeName)
            If TypeOf value Is BooleanValueList Then Return AddUnsafe(column, DirectCast(value, BooleanValueList), typeName)
            If TypeOf value Is ReferenceValue Then Return AddUnsafe(column, DirectCast(value, ReferenceValue), typeName)
            If TypeOf value Is ReferenceValueList Then Return AddUnsafe(column, DirectCast(value, ReferenceValueList), typeName)
            If TypeOf value Is BinaryValue Then Return AddUnsafe(column, DirectCast(value, BinaryValue), typeName)
            If TypeOf value Is DateValue Then Return AddUnsafe(column, DirectCast(value, DateValue), typeName)
            If TypeOf value Is DateTimeValue Then Return AddUnsafe(column, DirectCast(value, DateTimeValue), typeName)
            If TypeOf value Is TimeOfDayValue Then Return AddUnsafe(column, DirectCast(value, TimeOfDayValue), typeName)
            Return Nothing
        End Function

        ''' <summary>
        ''' Maps a CellData by its status. Unavailable means the cell should not exist, so any cell
        ''' under key is removed and Nothing is returned. Available stores the carried value with
        ''' its type name. Any other status creates a value-less cell that records only that status.
        ''' </summary>
        Public Function Add(key As ColumnKey, item As CellData) As Cell
            CheckDisposed()
            If item.Status = CellStatus.Unavailable Then
                Remove(key)
                Return Nothing
            Else
                If item.Status = CellStatus.Available Then
                    Return Add(key, item.Value, item.TypeName)
                Else
                    Return Add(key, item.Status, item.TypeName)
                End If
            End If
        End Function

        ''' <summary>
        ''' Uses the integer inside the key as the column index and sets no type name.
        ''' </summary>
        Public Function Add(key As ColumnKey, status As CellStatus) As Cell
            Return AddCellByColumnIndex(key.Value, status, Nothing)
        End Function

        Public Function Add(key As ColumnKey, status As CellStatus, typeName As String) As Cell
            Return AddCellByColumnIndex(key.Value, status, typeName)
        End Function

        ''' <summary>
        ''' Builds a cell that holds a status but no value. The column is resolved before the status
        ''' is checked. Available is rejected with ArgumentException because available cells are
        ''' created through the value overloads, as Add with CellData does.
        ''' </summary>
        Friend Function AddCellByColumnIndex(columnKey As Integer, status As CellStatus, typeName As String) As Cell

            Dim columnBase As ColumnBase = Nothing
            Dim cell As Cell = Nothing

            columnBase = GetColumn(columnKey)
            If status = CellStatus.Available Then
                Throw New ArgumentException("Type name is required for available cells!")
            End If

            'Create cell
            cell = New Cell(status, Me.Parent, columnBase)

            'Add type name if defined
            If Not String.IsNullOrEmpty(typeName) Then
                ' An empty or Nothing type name skips this assignment, so callers can pass Nothing
                ' to mean no type name.
                cell.TypeName = typeName
            End If

            ' Registers the new cell with True, as the key-based binary path also does; the
            ' unchecked AddUnsafe binary path passes False instead.
            UpdateReferences(cell, True)

            Return cell
        End Function

        ''' <summary>
        ''' Convenience form with no type name.
        ''' </summary>
        Public Function Add(key As ColumnKey, value As ContiguousByteArray) As Cell
            Return Add(key, value, Nothing)
        End Function

        ''' <summary>
        ''' Accepts binary data only for a column whose Type is Binary and whose AggregationType is
        ''' Single. For example, a Binary column with any other aggregation raises the first
        ''' ArgumentException, which names the aggregation type. A column of any other type raises
        ''' the second, which names the column type. On either failure no cell is created or
        ''' registered.
        ''' </summary>
        Public Function Add(key As ColumnKey, value As ContiguousByteArray, typeName As String) As Cell
            Dim columnBase As ColumnBase = GetColumn(key.Value)
            Dim newValue As Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues.BinaryValue
            If columnBase.Type = Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.Binary Then
                If columnBase.AggregationType = CellValues.AggregationType.[Single] Then
                    newValue = New Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues.BinaryValue(value)
                Else
                    Throw New ArgumentException(String.Format("Cannot parse cell value, column '{0}' type does not correspond to!", columnBase.AggregationType.ToString()))
                End If
            Else
                Throw New ArgumentException(String.Format("Cannot parse cell value, column type '{0}' does not correspond to typed cell!", columnBase.Type))
            End If

            'Create cell
            Dim cell As Cell = New Cell(newValue, Me.Parent, columnBase)

            'Add type name if defined
            If Not String.IsNullOrEmpty(typeName) Then
                cell.TypeName = typeName
            End If

            ' Registration happens only after the value and type name are set, so the cell is
            ' complete when it is registered.
            UpdateReferences(cell, True)

            Return cell
        End Function

        ''' <summary>
        ''' Convenience form with no type name.
        ''' </summary>
        Public Function AddUnsafe(column As ColumnBase, value As ContiguousByteArray) As Cell
            Return AddUnsafe(column, value, Nothing)
        End Function

        ''' <summary>
        ''' Skips every column check made by the key-based binary overload. The bytes are wrapped in
        ''' a BinaryValue for whatever column is given, so the caller must ensure the column takes
        ''' single binary values.
        ''' </summary>
        Public Function AddUnsafe(column As ColumnBase, value As ContiguousByteArray, typeName As String) As Cell
            'Create cell
            Dim newValue As New Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues.BinaryValue(value)
            Dim cell As New Cell(newValue, Me.Parent, column)
            'Add type name if defined
            If Not String.IsNullOrEmpty(typeName) Then
                cell.TypeName = typeName
            End If
            ' False here, versus True on the checked paths, is the only difference in how the cell
            ' is registered.
            UpdateReferences(cell, False)
            Return cell
        End Function

        ''' <summary>
        ''' Forwards to the Boolean overload with Nothing as the type name.
        ''' </summary>
        Public Function Add(key As ColumnKey, value As Boolean) As Cell
            Return Add(key, value, Nothing)
        End Function
    End Class
End Namespace
