' Identifies a grid cell by the integers of its column key and row key, built either from typed
' keys or, inside the assembly, from the raw numbers. Equality and hashing use both numbers, and
' ToString renders them as "(column:row)". Sorting is row-major: rows are compared first, then
' columns within a row.
Imports System.Globalization
Namespace Identification
    Public Structure CellKey
        Implements IComparable(Of CellKey)

        ''' <summary>
        ''' The raw column and row numbers are stored instead of key structures, and ColumnKey and
        ''' RowKey build new wrappers on each read.
        ''' </summary>
        Friend ReadOnly Property ColumnKeyValue As Integer
        Friend ReadOnly Property RowKeyValue As Integer
        Public ReadOnly Property ColumnKey As ColumnKey
            Get
                Return New ColumnKey(ColumnKeyValue)
            End Get
        End Property
        Public ReadOnly Property RowKey As RowKey
            Get
                Return New RowKey(RowKeyValue)
            End Get
        End Property
        Public ReadOnly Property IsValid As Boolean
            Get
                ' Both parts must be positive, so the default (0:0) cell is invalid.
                Return Me.ColumnKeyValue > 0 And Me.RowKeyValue > 0
            End Get
        End Property
        Public Sub New(columnKey As ColumnKey, rowKey As RowKey)
            Me.ColumnKeyValue = columnKey.Value
            Me.RowKeyValue = rowKey.Value
        End Sub
        ''' <summary>
        ''' Lets assembly code build a cell from raw numbers without creating key structures; no
        ''' range check is made here.
        ''' </summary>
        Friend Sub New(columnKeyValue As Integer, rowKeyValue As Integer)
            Me.ColumnKeyValue = columnKeyValue
            Me.RowKeyValue = rowKeyValue
        End Sub
        Public Overrides Function GetHashCode() As Integer
            ' Equal cells hash equally; for column 3 and row 5 the hash is 3 Xor 5 = 6.
            Return ColumnKeyValue.GetHashCode Xor RowKeyValue.GetHashCode
        End Function
        Public Overloads Function Equals(obj As CellKey) As Boolean
            If obj.RowKeyValue <> Me.RowKeyValue OrElse obj.ColumnKeyValue <> Me.ColumnKeyValue Then
                Return False
            End If
            Return True
        End Function
        Public Overrides Function Equals(obj As Object) As Boolean
            If obj Is Nothing Then
                Return False
            End If
            If TypeOf (obj) Is CellKey Then
                Dim oc As CellKey = CType(obj, CellKey)
                Dim ti As CellKey = Me
                If oc.RowKeyValue = ti.RowKeyValue AndAlso oc.ColumnKeyValue = ti.ColumnKeyValue Then
                    Return True
                End If
            End If
            Return False
        End Function
        Public Overrides Function ToString() As String
            ' For column 2 and row 7 the result is "(2:7)".
            Return String.Format(CultureInfo.CurrentCulture, "({0}:{1})", Me.ColumnKeyValue, Me.RowKeyValue)
        End Function

        Public Shared Operator =(Left As CellKey, Right As CellKey) As Boolean
            If CObj(Left) Is Nothing Then
                Return CObj(Right) Is Nothing
            End If
            Return Left.Equals(Right)
        End Operator
        Public Shared Operator <>(Left As CellKey, Right As CellKey) As Boolean
            Return Not Left = Right
        End Operator

        Public Function CompareTo(other As CellKey) As Integer Implements IComparable(Of CellKey).CompareTo
            ' The row decides first, so (5:1) sorts before (1:2) because row 1 is less than row 2;
            ' columns are compared only when the rows are equal.
            If Not Me.RowKeyValue.Equals(other.RowKeyValue) Then
                Return Me.RowKeyValue.CompareTo(other.RowKeyValue)
            End If
            Return Me.ColumnKeyValue.CompareTo(other.ColumnKeyValue)
        End Function
    End Structure
End Namespace
