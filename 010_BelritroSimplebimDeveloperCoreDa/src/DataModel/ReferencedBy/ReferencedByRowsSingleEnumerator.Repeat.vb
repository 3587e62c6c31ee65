' Enumerates a single row key: the first MoveNext returns True and every later call returns False,
' while Current returns the stored key at any point.
Namespace DataModel.ReferencedBy
  Public Class ReferencedByRowsSingleEnumerator
    Implements Collections.Generic.IEnumerator(Of Integer)

    Private mRow As Integer
    Private mFinished As Boolean
    Private mDisposed As Boolean

    ''' <summary>
    ''' CTOR
    ''' </summary>
    ''' <param name="rowKeyValue">index of row</param>
    Friend Sub New(ByVal rowKeyValue As Integer)
      mRow = rowKeyValue
    End Sub

    Public ReadOnly Property Current As Integer Implements IEnumerator(Of Integer).Current
      Get
        Return mRow
      End Get
    End Property

    Private ReadOnly Property IEnumerator_Current As Object Implements IEnumerator.Current
      Get
        Return Current
      End Get
    End Property

    ''' <summary>
    ''' mFinished is set once and never cleared, so the one value is yielded at most once per
    ''' instance.
    ''' </summary>
    Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
      If mFinished Then
        Return False
      Else
        mFinished = True
        Return True
      End If
    End Function

    ''' <summary>
    ''' Leaves mFinished as it is, so after Reset the enumerator still yields nothing more.
    ''' </summary>
    Public Sub Reset() Implements IEnumerator.Reset
      ' NOP
    End Sub

    ''' <summary>
    ''' Only records disposal; the enumerator holds no resources to free.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
      If Not mDisposed Then
        mDisposed = True
      End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
      Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub

  End Class
End Namespace
