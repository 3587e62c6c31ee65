' Holds one byte buffer, taken from a ContiguousMemoryStream or read from a StreamSectionReader.
' It writes the buffer as a length prefix followed by the raw bytes and orders instances by
' length, then byte by byte.
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports System.IO

Namespace Collections
    Partial Public Class ContiguousByteArray
        Implements IComparable(Of ContiguousByteArray)
        Private _Bytes As Byte()

        Public Sub New(stream As ContiguousMemoryStream)
            _Bytes = stream.ToArray
        End Sub

        Public Sub New(reader As StreamSectionReader)
            _Bytes = reader.ReadByteArray()
        End Sub

        Public ReadOnly Property Length As Integer
            Get
                Return _Bytes.Count
            End Get
        End Property


        Public Function GetStream() As MemoryStream
            ' The stream wraps _Bytes itself and is writable, so writes change this instance, but
            ' it cannot grow past Length.
            Return New MemoryStream(_Bytes, True)
        End Function

        Friend Sub WriteTo(writer As StreamSectionWriter)
            writer.WriteInt32(Length)
            writer.Write(_Bytes)
        End Sub

        Friend Sub WriteToStream(streamer As Stream)
            ' BitConverter writes the 4-byte length prefix in the machine's byte order.
            streamer.Write(BitConverter.GetBytes(Length), 0, 4)
            streamer.Write(_Bytes, 0, _Bytes.Count)
        End Sub

        Public Function CompareTo(other As ContiguousByteArray) As Integer Implements IComparable(Of ContiguousByteArray).CompareTo
            ' Shorter arrays sort first whatever their content, e.g. {9} before {0, 0}; equal
            ' lengths compare as unsigned bytes, so {1, 200} follows {1, 5}.
            Dim result As Integer = _Bytes.Length.CompareTo(other._Bytes.Length)
            If result <> 0 Then
                Return result
            End If
            For i As Integer = 0 To _Bytes.Length - 1
                result = _Bytes(i).CompareTo(other._Bytes(i))
                If result <> 0 Then
                    Return result
                End If
            Next
            Return 0
        End Function

    End Class
End Namespace
