' Enumerates exactly one row key, the integer passed to the constructor. The first MoveNext
' returns True and every later call returns False. Current returns that key no matter where the
' enumeration stands.
Namespace DataModel.ReferencedBy
Public Class ReferencedByRowsSingleEnumerator
    Implements IEnumerator(Of Integer)

    Private m_rowKeyValue As Integer
    Private MoveNextHasBeenCalledFlag As Boolean
    Private m_Disposed As Boolean

    Friend Sub New(rowKeyValue As Integer)
        m_rowKeyValue = rowKeyValue
    End Sub

    ''' <summary>
    ''' Returns the key even before MoveNext or after the end, rather than throwing.
    ''' </summary>
    Public ReadOnly Property Current As Integer Implements IEnumerator(Of Integer).Current
        Get
            Return m_rowKeyValue
        End Get
    End Property

    Private ReadOnly Property System_Collections_IEnumerator_Current As Object Implements IEnumerator.Current
        Get
            Return Current
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
        Dim isValid As Boolean = False

        If Not MoveNextHasBeenCalledFlag Then
            MoveNextHasBeenCalledFlag = True
            isValid = True
        Else
            isValid = False
        End If

        Return isValid
    End Function

    ''' <summary>
    ''' Reset does nothing, so the called flag stays set and a reset enumerator yields nothing more.
    ''' </summary>
    Public Sub Reset() Implements IEnumerator.Reset
    End Sub

    ''' <summary>
    ''' Only records disposal. Nothing else reads the flag, so Current and MoveNext keep working
    ''' afterwards.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not m_Disposed Then
            m_Disposed = True
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class
End Namespace
