' Extends MemoryStream with typed binary writes and matching reads, so values written in order by
' the Write methods can be read back in the same order by the Read methods. Each value is laid out
' by BitConverter in the machine's byte order. Strings carry a 32-bit character count before their
' UTF-16 code units. Every read decodes through one shared 8-byte scratch array and throws
' FieldAccessException when the stream ends before a value is complete.
Imports System.IO
Namespace Serialization
Public NotInheritable Class ContiguousMemoryStream
    Inherits MemoryStream
#Region "Private Variables"
    ''' <summary>
    ''' Scratch space for every Read method; 8 bytes fits the widest value, Int64 or Double, and
    ''' each read overwrites it before decoding.
    ''' </summary>
    Private _rdBuffer As Byte()
#End Region
#Region "Constructors"
    Public Sub New()
        MyBase.New()
        _rdBuffer = New Byte(0 To 8 - 1) {}
    End Sub

    Public Sub New(capacity As Integer)
        MyBase.New(capacity)
        _rdBuffer = New Byte(0 To 8 - 1) {}
    End Sub

    ''' <summary>
    ''' Wraps the given array slice as MemoryStream does, so the stream cannot grow past count
    ''' bytes.
    ''' </summary>
    Public Sub New(buffer As Byte(), index As Integer, count As Integer)
        MyBase.New(buffer, index, count)
        _rdBuffer = New Byte(0 To 8 - 1) {}
    End Sub
#End Region
#Region "Public Methods"
    Public Sub WriteBoolean(item As Boolean)
        ' BitConverter yields a single byte for a Boolean, 1 for True and 0 for False.
        Dim val As Byte() = BitConverter.GetBytes(item)
        WriteByte(val(0))
    End Sub

    Public Sub WriteInt16(item As Int16)
        Dim val As Byte() = BitConverter.GetBytes(item)
        Write(val, 0, 2)
    End Sub

    Public Sub WriteInt32(item As Int32)
        Dim val As Byte() = BitConverter.GetBytes(item)
        Write(val, 0, 4)
    End Sub

    Public Sub WriteInt64(item As Int64)
        Dim val As Byte() = BitConverter.GetBytes(item)
        Write(val, 0, 8)
    End Sub

    Public Sub WriteSingle(item As Single)
        Dim val As Byte() = BitConverter.GetBytes(item)
        Write(val, 0, 4)
    End Sub

    Public Sub WriteDouble(item As Double)
        Dim val As Byte() = BitConverter.GetBytes(item)
        Write(val, 0, 8)
    End Sub

    Public Sub WriteChar(item As Char)
        ' A Char is written as its 2-byte UTF-16 code unit, matching the 2-byte read in ReadChar.
        Dim val As Byte() = BitConverter.GetBytes(item)
        Write(val, 0, 2)
    End Sub

    Public Sub WriteString(item As String)
        ' Null and empty both write a zero count, so ReadString gives back an empty string for
        ' either.
        If String.IsNullOrEmpty(item) Then
            WriteInt32(0)
            Return
        End If
        ' The prefix counts chars, not bytes: "ab" becomes 4 count bytes then 4 char bytes, 8 in
        ' all.
        WriteInt32(item.Length)
        Dim charArray As Char() = item.ToCharArray()
        Dim upper As Integer = charArray.Length - 1
        Dim index As Integer = 0
        While index <= upper
            WriteChar(charArray(index))
            index += 1
        End While
    End Sub

    Public Function ReadBoolean() As Boolean
        Dim res As Boolean = False

        ' Any nonzero byte decodes as True; on a short read, Position has still moved past
        ' whatever bytes were available before the exception.
        If Read(_rdBuffer, 0, 1) = 1 Then
            res = BitConverter.ToBoolean(_rdBuffer, 0)
        Else
            Throw New FieldAccessException(My.Resources.StreamOutOfRange)
        End If

        Return res
    End Function

    Public Function ReadInt16() As Int16
        Dim res As Int16 = 0

        If Read(_rdBuffer, 0, 2) = 2 Then
            res = BitConverter.ToInt16(_rdBuffer, 0)
        Else
            Throw New FieldAccessException(My.Resources.StreamOutOfRange)
        End If

        Return res
    End Function

    Public Function ReadInt32() As Int32
        Dim res As Int32 = 0

        If Read(_rdBuffer, 0, 4) = 4 Then
            res = BitConverter.ToInt32(_rdBuffer, 0)
        Else
            Throw New FieldAccessException(My.Resources.StreamOutOfRange)
        End If

        Return res
    End Function

    Public Function ReadInt64() As Int64
        Dim res As Int64 = 0

        If Read(_rdBuffer, 0, 8) = 8 Then
            res = BitConverter.ToInt64(_rdBuffer, 0)
        Else
            Throw New FieldAccessException(My.Resources.StreamOutOfRange)
        End If

        Return res
    End Function

    Public Function ReadSingle() As Single
        Dim res As Single = 0


        If Read(_rdBuffer, 0, 4) = 4 Then
            res = BitConverter.ToSingle(_rdBuffer, 0)
        Else
            Throw New FieldAccessException(My.Resources.StreamOutOfRange)
        End If

        Return res
    End Function

    Public Function ReadDouble() As Double
        Dim res As Double = 0


        If Read(_rdBuffer, 0, 8) = 8 Then
            res = BitConverter.ToDouble(_rdBuffer, 0)
        Else
            Throw New FieldAccessException(My.Resources.StreamOutOfRange)
        End If

        Return res
    End Function

    Public Function ReadChar() As Char
        Dim res As Char = ChrW(0)


        If Read(_rdBuffer, 0, 2) = 2 Then
            res = BitConverter.ToChar(_rdBuffer, 0)
        Else
            Throw New FieldAccessException(My.Resources.StreamOutOfRange)
        End If

        Return res
    End Function

    Public Function ReadString() As String
        Dim res As String = String.Empty

        Dim loadCount As Integer = 0
        Dim i As Integer = 0
        Dim buffer As Char()

        'read total char count
        loadCount = ReadInt32()

        If loadCount = 0 Then
            Return String.Empty
        End If

        ' Rejects a negative or oversized count before allocating, and CLng keeps the product from
        ' overflowing Integer; for example a count of 5 needs 10 bytes, so with 8 bytes left after
        ' the prefix the read fails.
        If loadCount < 0 OrElse CLng(loadCount) * 2L > Length - Position Then
            Throw New FieldAccessException(My.Resources.StreamOutOfRange)
        End If

        buffer = New Char(0 To loadCount - 1) {}

        Dim lastIndex As Integer = loadCount - 1

        'load chars one by one
        While i <= lastIndex
            ' Each ReadChar still checks its own 2-byte read, though the length check above
            ' already ensures enough bytes remain.
            buffer(i) = ReadChar()
            i += 1
        End While

        res = New String(buffer)

        Return res
    End Function

#End Region
End Class
End Namespace
