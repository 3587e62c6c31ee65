Imports System.Text
Imports System.Security.Cryptography


Friend Class CrypticCustom
    Inherits CrypticBase

    Private _pointer As Integer
    Private _goingUp As Boolean

    Friend Sub New(password As String)
        MyBase.New(password)
    End Sub

    Protected Overrides Sub SetKeys(password As String)
        Dim passwordBytes() As Byte
        passwordBytes = Encoding.Unicode.GetBytes(password)
        ' Derives the 24 key bytes and then the 8 IV bytes from one continuing walk over the
        ' UTF-16 password bytes, so the IV picks up where the key stopped; _pointer and _goingUp
        ' are reset first so the result depends only on the password.
        _pointer = 0
        _goingUp = True
        key = New Byte(23) {}
        iv = New Byte(7) {}
        For i As Integer = 0 To 23
            key(i) = GetNextByte(passwordBytes)
        Next i
        For i As Integer = 0 To 7
            iv(i) = GetNextByte(passwordBytes)
        Next i
    End Sub

    Private Function GetNextByte(ByVal userBytes() As Byte) As Byte
        Dim nextbyte As Byte
        ' Byte Nothing is 0, so zero bytes are skipped: the walk moves forward, bounces back from
        ' the end, bounces again at index 0, and repeats until a nonzero byte is read. For "ab"
        ' the bytes are 97,0,98,0 and the yielded sequence is 97,98,98,97,98,98,97 and so on. An
        ' empty password fails on its first index.
        While nextbyte = Nothing
            If _goingUp Then
                If _pointer < userBytes.Length Then
                    nextbyte = userBytes(_pointer)
                    _pointer += 1
                Else
                    _goingUp = False
                    _pointer = Math.Max(_pointer - 2, 0)
                    nextbyte = userBytes(_pointer)
                    _pointer -= 1
                End If
            Else
                If _pointer > 0 Then
                    nextbyte = userBytes(_pointer)
                    _pointer -= 1
                Else
                    _pointer = 0
                    nextbyte = userBytes(_pointer)
                    _goingUp = True
                    _pointer += 1
                End If
            End If
        End While
        Return nextbyte
    End Function

    Protected Overrides Sub SetKeys()
    End Sub

End Class
