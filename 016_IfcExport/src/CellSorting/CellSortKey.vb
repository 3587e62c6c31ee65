' Wraps a data-cube cell as a key that can be hashed, tested for equality and sorted, so that
' cells with equal values under one column type act as one key. The constructor captures the
' cell's value, its column type as an integer index, and the value's hash. Equals and CompareTo
' both check the hash first, then the column type index, then the value itself. As a result,
' sorting puts equal keys next to each other rather than ranking them by value. An aggregation
' setting travels with each key but takes no part in equality or ordering.
Option Strict Off

Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.Math
Imports Belritro.simplebim.Developer.Core.Runtime
Imports Belritro.simplebim.Developer.Core.Units

Namespace CellSorting

    <DebuggerDisplay("Property Name = {PropertyName}, Column Type = {ColumnType}, Type Name = {TypeName}")>
    Friend Class CellSortKey : Implements IComparable(Of CellSortKey)


        ''' <summary>
        ''' The cell the key was built from; CompareTo reads its value again for all its type checks
        ''' except the string one.
        ''' </summary>
        Private _cell As Cell
        Private _propertyName As String
        Private _typeName As String

        Private _columnType As ColumnType
        ''' <summary>
        ''' The column type as an integer, used as the second tie-breaker in both Equals and
        ''' CompareTo.
        ''' </summary>
        Private _index As Integer
        ''' <summary>
        ''' Computed once in the constructor from the value captured there, and never recomputed
        ''' afterwards.
        ''' </summary>
        Private _hash As Integer
        Private _value As CellValueBase
        ''' <summary>
        ''' Holds the enum's default until SetAggregation is called.
        ''' </summary>
        Private _aggregation As AggregationType

        ''' <summary>
        ''' The type name is the text handed in and the column type the cell's column's (SetTypeName and ParseColumnType,
        ''' written for another set of column kinds, are in CellSortKey.OtherVersion.vb). The hash is
        ''' the value's and the index the column type, so equal values of one type are one key.
        ''' </summary>
        Friend Sub New(cell As Cell, propertyName As String, typeName As String, columnType As String)
            _cell = cell
            _propertyName = propertyName
            _value = cell.Value
            _typeName = typeName
            ' The column type is read from the cell's own column, not from the columnType text
            ' passed in.
            _columnType = cell.Column.ColumnType
            _index = CInt(_columnType)
            ' A key whose cell has no value gets the hash zero.
            _hash = If(_value Is Nothing, 0, _value.GetHashCode())
        End Sub

        Public Function GetAggregation() As AggregationType
            Return _aggregation
        End Function

        Public Sub SetAggregation(aggregation As AggregationType)
            _aggregation = aggregation
        End Sub

        Friend Function GetCell() As Cell
            Return _cell
        End Function

        Friend Function GetPropertyName() As String
            Return _propertyName
        End Function

        Friend Function GetColumnType() As ColumnType
            Return _columnType
        End Function

        Friend Function GetTypeName() As String
            Return _typeName
        End Function





        Public Overrides Function GetHashCode() As Integer
            Return _hash
        End Function



        Public Overrides Function Equals(obj As Object) As Boolean

            If obj Is Nothing Then Return False

            If TypeOf obj Is CellSortKey Then
                Dim other = CType(obj, CellSortKey)

                ' The cheap integer checks run before the value comparison, and keys of different
                ' column types are unequal even when their values match.
                If _hash = other._hash Then
                    If _index = other._index Then

                        If _value.Equals(other._value) Then Return True

                    End If

                End If

            End If

            Return False
        End Function


        Public Function CompareTo(other As CellSortKey) As Integer Implements IComparable(Of CellSortKey).CompareTo

            ' Keys sort by hash first, so two strings with different hashes are ordered by those
            ' hashes, not alphabetically.
            Dim result As Integer = _hash.CompareTo(other._hash)

            If result <> 0 Then Return result

            result = _index.CompareTo(other._index)

            If result <> 0 Then Return result


            ' This is reached only when the hash and column type tie, and the other key's value is
            ' cast to the same value type as this one's.
            If TypeOf _value Is StringValue Then
                Return CType(_value, StringValue).Value.CompareTo(CType(other._value, StringValue).Value)
            End If


            If TypeOf GetCell().Value Is DoubleValue Then
                Return CType(_value, DoubleValue).Value.CompareTo(CType(other._value, DoubleValue).Value)
            End If


            If TypeOf GetCell().Value Is MeasureValue Then
                Return CType(_value, MeasureValue).Value.CompareTo(CType(other._value, MeasureValue).Value)
            End If


            If TypeOf GetCell().Value Is IntegerValue Then
                Return CType(_value, IntegerValue).Value.CompareTo(CType(other._value, IntegerValue).Value)
            End If


            If TypeOf GetCell().Value Is BooleanValue Then
                Return CType(_value, BooleanValue).Value.CompareTo(CType(other._value, BooleanValue).Value)
            End If


            If TypeOf GetCell().Value Is LogicalValue Then

                Return CType(_value, LogicalValue).Value.CompareTo(CType(other._value, LogicalValue).Value)
            End If

            ' When the value is none of the six handled types, the keys tie at zero once hash and
            ' column type match.
            Return 0

        End Function

    End Class
End Namespace
