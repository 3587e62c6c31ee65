Namespace ReferenceGeometry
''' <summary>
''' Iterator for the <see cref="Triangle3DCollection"/>.
''' </summary>
Public Class Triangle3DEnumerator
    Implements IEnumerator(Of Triangle3D)

    Private _parent As Triangle3DCollection
    Private _index As Integer
    Private _current As Triangle3D?
    Private _disposedValue As Boolean

    ''' <summary>
    ''' Creates a new <see cref="Triangle3DEnumerator"/>.
    ''' </summary>
    ''' <param name="parent">The <see cref="Triangle3DCollection"/>.</param>
    Friend Sub New(parent As Triangle3DCollection)

        Me._parent = parent
        ' Indexing starts at 0. Items are read through the parent indexer, so triangles added
        ' during enumeration are also visited.
        Me._index = 0
    End Sub

    ''' <summary>
    ''' Gets the Current element in the collection.
    ''' </summary>
    Public ReadOnly Property Current As Triangle3D Implements IEnumerator(Of Triangle3D).Current
        Get
            ' Before the first MoveNext or after it returns False, _current has no value and Value
            ' throws InvalidOperationException.
            Return Me._current.Value
        End Get
    End Property

    ''' <summary>
    ''' Gets the Current element in the collection.
    ''' </summary>
    Private ReadOnly Property CurrentObject As Object Implements IEnumerator.Current
        Get
            Return Me.Current
        End Get
    End Property

    ''' <summary>
    ''' Determines if has a new element in the collection.
    ''' </summary>
    ''' <returns></returns>
    Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
        ' The parent returns Nothing for any index past the end, which ends the enumeration.
        Me._current = Me._parent(Me._index)
        Me._index += 1
        Return Me._current.HasValue
    End Function

    ''' <summary>
    ''' Resets the enumerator and the current element.
    ''' </summary>
    Public Sub Reset() Implements IEnumerator.Reset
        Me._index = 0
        Me._current = Nothing
    End Sub

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me._disposedValue Then
            If disposing Then
                ' After disposal the parent reference is gone, so MoveNext must not be called
                ' again.
                Me._parent = Nothing
            End If
        End If
        Me._disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
End Namespace
