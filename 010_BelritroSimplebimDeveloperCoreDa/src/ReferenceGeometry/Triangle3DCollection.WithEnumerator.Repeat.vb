Namespace ReferenceGeometry

#Region "Triangle3D Collection"

    ''' <summary>
    ''' Defines a group of triangles.
    ''' <remarks>This defines a collection of triangle faces for rendering purposes.</remarks>
    ''' </summary>
    Public Class Triangle3DCollection

        Implements IEnumerable(Of Triangle3D)

#Region "Fields"

        ''' <summary>
        ''' Estimated size of a chunk.
        ''' </summary>
        Private Const EstimatedElementsPerChunk As Integer = 1770
        ''' <summary>
        ''' Holds the data.
        ''' </summary>
        Private _data As List(Of List(Of Triangle3D))
        ''' <summary>
        ''' Holds the number of rows to store.
        ''' </summary>
        Private _rowCount As Integer
        ''' <summary>
        ''' Holds the index of the current row.
        ''' </summary>
        Private _itemCount1 As Integer
        ''' <summary>
        ''' Holds the number of items in the current row.
        ''' </summary>
        Private _itemCount2 As Integer
        ''' <summary>
        ''' Holds whether the collection has been cleared or not.
        ''' </summary>
        Private _cleared As Boolean
        ''' <summary>
        ''' Holds the number of items to store in one row.
        ''' </summary>
        Private _itemCountPerRow As Integer

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Initializes a new instance of the Triangle3DCollection class.
        ''' </summary>
        Public Sub New()
            _rowCount = 0
            _itemCount1 = 0
            _itemCount2 = 0
            ' The row size is fixed for the life of the instance. Count and Item both depend on it
            ' never changing.
            _itemCountPerRow = EstimatedElementsPerChunk
            _data = New List(Of List(Of Triangle3D))
            _cleared = True
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the Triangle3DCollection class with an initial capacity.
        ''' </summary>
        ''' <param name="capacity">The initial capacity.</param>
        Public Sub New(ByVal capacity As Integer)

            ' Calculate the row size.
            Dim rowCountFactor As Integer
            rowCountFactor = 1
            ' Finds the smallest number of rows that keeps each row under 1770 items. For example,
            ' capacity 5000 tries 5000, then 2500, then 1667, giving 3 rows of 1667.
            Do
                If System.Math.Ceiling(capacity / rowCountFactor) < EstimatedElementsPerChunk Then
                    Exit Do
                End If
                rowCountFactor += 1
            Loop

            ' Math.Ceiling returns a Double that is already whole, so the Integer conversion loses
            ' nothing. Rounding up makes rows times row size at least the capacity.
            _itemCountPerRow = System.Math.Ceiling(capacity / rowCountFactor)
            If _itemCountPerRow = 0 Then _itemCountPerRow = EstimatedElementsPerChunk

            _rowCount = rowCountFactor

            _itemCount1 = 0
            ' Only the outer list is presized. Rows are created lazily by Add.
            _data = New List(Of List(Of Triangle3D))(_rowCount)
            _itemCount2 = 0
            _cleared = True

        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Gets the number of items in the collection.
        ''' </summary>
        ''' <returns>The number of items.</returns>
        Public ReadOnly Property Count As Integer
            Get
                ' _cleared stays true only until the first Add, so a new collection reports 0
                ' before any row exists.
                If _cleared Then Return 0
                ' This holds because every row before the current one is full. Add moves on only
                ' once a row reaches the row size.
                Return _itemCount1 * _itemCountPerRow + _itemCount2
            End Get
        End Property

        ''' <summary>
        ''' Gets the item with the particular index.
        ''' </summary>
        ''' <param name="index">The index of that item.</param>
        ''' <returns>The item if it could be found; otherwise Nothing.</returns>
        Default Public ReadOnly Property Item(ByVal index As Integer) As Triangle3D?
            Get
                Dim result As Triangle3D?
                result = Nothing

                ' Out-of-range indexes return Nothing instead of throwing. The enumerator relies
                ' on this to detect the end.
                If _cleared Or index < 0 Then Return result

                Dim row As Integer
                Dim column As Integer
                ' With 1667 items per row, index 3400 gives row 2, column 66.
                row = System.Math.Floor(index / _itemCountPerRow)
                column = index Mod _itemCountPerRow

                ' Only the last row can be partly filled, so only there is the column checked
                ' against the item count.
                If row + 1 > _data.Count Then
                    Return result
                ElseIf row + 1 = _data.Count Then
                    If column + 1 > _itemCount2 Then
                        Return result
                    End If
                End If

                result = _data(row)(column)

                Return result

            End Get
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Adds an item to the collection.
        ''' </summary>
        ''' <param name="item">The item to be added.</param>
        Public Sub Add(ByVal item As Triangle3D)

            If _data.Count = 0 Then

                ' Add the first row.
                _data.Add(New List(Of Triangle3D)(_itemCountPerRow))

            ElseIf _itemCount2 = _itemCountPerRow Then

                ' The current row is full, so move on to the next row.
                If _itemCount1 + 2 > _data.Count Then
                    ' Rows are never removed, so _data.Count is always _itemCount1 + 1 here and a
                    ' new row is always appended.
                    _data.Add(New List(Of Triangle3D)(_itemCountPerRow))
                End If

                _itemCount1 += 1
                _itemCount2 = 0

            End If

            ' Each row is created with capacity equal to the row size, so adding within a row does
            ' not reallocate unless TrimExcess has shrunk it.
            _data(_itemCount1).Add(item)
            _itemCount2 += 1

            _cleared = False

        End Sub

        ''' <summary>
        ''' Sets the capacity of the current row to the number of items it holds.
        ''' </summary>
        Public Sub TrimExcess()
            If _data.Count > 0 Then
                ' Only the current row can have spare capacity, because earlier rows are full and
                ' were created at exactly the row size. A later Add grows this row again.
                _data(_itemCount1).TrimExcess()
            End If
        End Sub

#End Region

#Region "Iterator access"

        ''' <summary>
        ''' Gets an enumerator.
        ''' </summary>
        ''' <returns>The enumerator.</returns>
        Public Function GetEnumerator() As IEnumerator(Of Triangle3D) Implements IEnumerable(Of Triangle3D).GetEnumerator
            ' The enumerator reads the collection live through its indexer, so items added during
            ' enumeration are seen.
            Return New Triangle3DEnumerator(Me)
        End Function

        ''' <summary>
        ''' Gets an enumerator.
        ''' </summary>
        ''' <returns>The enumerator.</returns>
        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

#End Region

    End Class

#End Region

#Region "Triangle3D Enumerator"

    ''' <summary>
    ''' Enumerator for the Triangle3DCollection class.
    ''' </summary>
    Public Class Triangle3DEnumerator

        Implements IEnumerator(Of Triangle3D)

#Region "Fields"

        ''' <summary>
        ''' Holds the parent.
        ''' </summary>
        Private _Parent As Triangle3DCollection
        ''' <summary>
        ''' Holds the current index.
        ''' </summary>
        Private _index As Integer
        ''' <summary>
        ''' Holds the current item.
        ''' </summary>
        Private _current As Triangle3D?
        ''' <summary>
        ''' Holds whether this instance has been disposed.
        ''' </summary>
        Private _isDisposed As Boolean

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Initializes a new instance of the <see cref="Triangle3DEnumerator"/> class.
        ''' </summary>
        ''' <param name="parent">The parent.</param>
        Friend Sub New(parent As Triangle3DCollection)
            _Parent = parent
            _index = 0
        End Sub

#End Region

#Region "Functions"

        ''' <summary>
        ''' Gets the current triangle.
        ''' </summary>
        ''' <returns>The triangle.</returns>
        Public ReadOnly Property Current As Triangle3D Implements IEnumerator(Of Triangle3D).Current
            Get
                ' Nullable.Value throws InvalidOperationException before the first MoveNext, after
                ' Reset, and after MoveNext has returned False.
                Return _current.Value
            End Get
        End Property

        Private ReadOnly Property Current1 As Object Implements IEnumerator.Current
            Get
                Return Current
            End Get
        End Property

        ''' <summary>
        ''' Moves to the next triangle in the collection.
        ''' </summary>
        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            ' Return the item and increment.
            _current = _Parent(_index)
            _index += 1
            Return _current.HasValue
        End Function

        ''' <summary>
        ''' Resets the enumerator to the first triangle.
        ''' </summary>
        Public Sub Reset() Implements IEnumerator.Reset
            _index = 0
            _current = Nothing
        End Sub

        ''' <summary>
        ''' The IDisposable implementation for this item.
        ''' </summary>
        ''' <param name="disposing">Whether this class should be disposed.</param>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not _isDisposed Then
                If disposing Then
                    ' Dropping the parent means MoveNext must not be called after Dispose.
                    _Parent = Nothing
                End If
            End If
            _isDisposed = True
        End Sub

        ''' <summary>
        ''' Dispose this enumerator and suppress GC destruction.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

    End Class

#End Region

End Namespace
