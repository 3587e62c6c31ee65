' Walks a BitArray upward from index 0, stopping at each set bit and reporting that index plus
' minKey as the key.
Option Strict On

Namespace Collections
Public Class KeyRangeFilterEnumerator
    Implements IEnumerator(Of Integer)

    Private list As BitArray
    Private idx As Integer, limit As Integer, minKey As Integer
    Private disposedValue As Boolean

    Friend Sub New(list As BitArray, minKey As Integer)
        Me.list = list
        Me.limit = list.Length
        Me.minKey = minKey
        idx = -1
    End Sub

    Public ReadOnly Property Current As Integer Implements IEnumerator(Of Integer).Current
        Get
            Return idx + Me.minKey
        End Get
    End Property
    Private ReadOnly Property Current1 As Object Implements IEnumerator.Current
        Get
            Return Me.Current()
        End Get
    End Property
    ''' <summary>
    ''' With minKey 10 and bits 2 and 5 set, successive calls yield 12 and 15, then False. For an
    ''' empty array, limit - 1 = -1 equals the starting idx, so the first call returns False.
    ''' </summary>
    Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
        Do
            If idx = (limit - 1) Then
                Return False
            Else
                idx += 1
            End If
        Loop While Not list(idx)
        Return True
    End Function
    ''' <summary>
    ''' Restores the position before the first bit, so the next MoveNext scans again from index 0.
    ''' </summary>
    Public Sub Reset() Implements IEnumerator.Reset
        idx = -1
    End Sub
#Region "IDisposable Support"
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                list = Nothing
            End If
        End If
        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
End Namespace
