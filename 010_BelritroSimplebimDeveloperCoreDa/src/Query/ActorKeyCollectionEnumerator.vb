' Presents a set of integer row ids as a sequence of ActorKey values, so callers can walk the set
' as actor keys. MoveNext and Reset pass straight through to one stored enumerator over the set,
' and Current wraps that enumerator's integer in a new ActorKey on each read. Dispose only drops
' the stored reference.
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace Query
Public Class ActorKeyCollectionEnumerator
    Implements IEnumerator(Of ActorKey)



#Region "Constructors"
    Friend Sub New(ByVal dict As HashSet(Of Integer))
        ' The set's enumerator is a structure; casting it to the interface boxes it once, so every
        ' later MoveNext, Current and Reset acts on that same boxed copy.
        _rowIdEnumerator = DirectCast(dict.GetEnumerator, System.Collections.Generic.IEnumerator(Of Integer))
    End Sub
#End Region

#Region "IEnumerator(Of ActorKey) Implementation"
    Public ReadOnly Property Current As ActorKey Implements IEnumerator(Of ActorKey).Current
        Get
            ' A fresh ActorKey is built on every read, so two reads at one position give equal but
            ' separate keys.
            Return New ActorKey(_rowIdEnumerator.Current)
        End Get
    End Property
#End Region

#Region "IEnumerator Implementation"
    Private ReadOnly Property IEnumerator_Current As Object Implements IEnumerator.Current
        Get
            Return Me.Current
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
        Return _rowIdEnumerator.MoveNext
    End Function

    Public Sub Reset() Implements IEnumerator.Reset
        _rowIdEnumerator.Reset()
    End Sub
#End Region

#Region "IDisposable Implementation"
    ' To detect redundant calls
    Private _disposedValue As Boolean

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me._disposedValue Then
            If disposing Then
                ' Once disposed, the field is Nothing, so the enumerator cannot be used again.
                _rowIdEnumerator = Nothing
            End If
        End If
        Me._disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    Private _rowIdEnumerator As System.Collections.Generic.IEnumerator(Of Integer)

End Class
End Namespace
