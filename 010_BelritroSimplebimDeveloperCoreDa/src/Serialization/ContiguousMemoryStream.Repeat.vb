' Serializes primitives and strings to an in-memory byte stream with BitConverter, in the
' machine's byte order, and reads them back. Values carry no type tags, so reads must follow the
' same order and types as the writes that produced the data. A string is an Int32 length followed
' by two bytes per char. Every read fills one shared scratch buffer and throws
' FieldAccessException when fewer bytes remain than the value needs.
Imports System.IO

Namespace Serialization

    Public NotInheritable Class ContiguousMemoryStream
        Inherits MemoryStream

        Public Sub New()


        End Sub

        Public Sub New(capacity As Integer)
            MyBase.New(capacity)
        End Sub

        ''' <summary>
        ''' Wraps count bytes of an existing array starting at index; MemoryStream cannot grow such
        ''' a stream, so writes beyond count fail.
        ''' </summary>
        Public Sub New(buffer() As Byte, index As Integer, count As Integer)
            MyBase.New(buffer, index, count)
        End Sub


        Public Sub WriteBoolean(item As Boolean)
            ' GetBytes yields a single byte for a Boolean, so exactly one byte is written.
            MyBase.WriteByte(CType(BitConverter.GetBytes(item), Byte())(0))
        End Sub

        Public Sub WriteInt16(item As Int16)
            MyBase.Write(BitConverter.GetBytes(item), 0, 2)
        End Sub

        Public Sub WriteInt32(item As Int32)
            MyBase.Write(BitConverter.GetBytes(item), 0, 4)
        End Sub

        Public Sub WriteInt64(item As Int64)
            MyBase.Write(BitConverter.GetBytes(item), 0, 8)
        End Sub

        Public Sub WriteSingle(item As Single)
            MyBase.Write(BitConverter.GetBytes(item), 0, 4)
        End Sub

        Public Sub WriteDouble(item As Double)
            MyBase.Write(BitConverter.GetBytes(item), 0, 8)
        End Sub

        Public Sub WriteChar(item As Char)
            MyBase.Write(BitConverter.GetBytes(item), 0, 2)
        End Sub

        ''' <summary>
        ''' Null and empty both write only a zero length, so ReadString returns String.Empty for
        ''' either; "abc" takes 4 + 3 × 2 = 10 bytes.
        ''' </summary>
        Public Sub WriteString(item As String)
            Dim characters As Char()
            If String.IsNullOrEmpty(item) Then
                Me.WriteInt32(0)
                Return
            End If
            Me.WriteInt32(item.Length)
            characters = item.ToCharArray()
            For i As Integer = 0 To characters.Length - 1
                Me.WriteChar(characters(i))
            Next
        End Sub

        ''' <summary>
        ''' Scratch space for every Read method; eight bytes covers the widest values, Int64 and
        ''' Double, and each read overwrites it.
        ''' </summary>
        Dim buffer As Byte() = New Byte(7) {}

        Public Function ReadBoolean() As Boolean

            ' A short read at the end of the stream still advances Position by the bytes it got
            ' before the exception is thrown.
            If MyBase.Read(buffer, 0, 1) = 1 Then
                Return BitConverter.ToBoolean(buffer, 0)

            End If
            Throw New FieldAccessException()

        End Function

        Public Function ReadInt16() As Short
            If MyBase.Read(buffer, 0, 2) = 2 Then
                Return BitConverter.ToInt16(buffer, 0)
            End If
            Throw New FieldAccessException()

        End Function

        Public Function ReadInt32() As Integer
            If MyBase.Read(buffer, 0, 4) = 4 Then
                Return BitConverter.ToInt32(buffer, 0)
            End If
            Throw New FieldAccessException()
        End Function

        Public Function ReadInt64() As Long
            If MyBase.Read(buffer, 0, 8) = 8 Then
                Return BitConverter.ToInt64(buffer, 0)
            End If
            Throw New FieldAccessException()
        End Function

        Public Function ReadSingle() As Single
            If MyBase.Read(buffer, 0, 4) = 4 Then
                Return BitConverter.ToSingle(buffer, 0)
            End If

            Throw New FieldAccessException()

        End Function


        Public Function ReadDouble() As Double
            If MyBase.Read(buffer, 0, 8) = 8 Then
                Return BitConverter.ToDouble(buffer, 0)
            End If
            Throw New FieldAccessException()
        End Function


        Public Function ReadChar() As Char

            If MyBase.Read(buffer, 0, 2) = 2 Then
                Return BitConverter.ToChar(buffer, 0)
            End If
            Throw New FieldAccessException()
        End Function

        Public Function ReadString() As String
            Dim count As Integer = Me.ReadInt32()
            Dim characters As Char()

            If count = 0 Then 'Empty str like null str
                Return String.Empty
            End If

            ' Each char needs two bytes, so with Length 20 and Position 10 at most 5 chars fit; a
            ' corrupt or negative count throws before the array is allocated.
            If count < 0 OrElse count > (MyBase.Length - MyBase.Position) \ 2 Then
                Throw New FieldAccessException()
            End If

            characters = New Char(count - 1) {}
            For i As Integer = 0 To count - 1
                characters(i) = Me.ReadChar()
            Next
            Return New String(characters)

        End Function

    End Class

End Namespace
