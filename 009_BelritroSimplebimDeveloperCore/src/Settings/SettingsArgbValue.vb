' Stores an optional color setting as four bytes in alpha, red, green, blue order, or stores
' nothing when the color is Color.Empty. Both constructors and SetValue go through SetArgbValue,
' which keeps _hasValue and _value in step. Value, GetComponents, WriteToStream and the debugger
' text then all read that same list by index. The serialized form is a tag byte of 1 followed by
' the four component bytes.
Imports System.IO
Imports System.Drawing

Namespace Settings
    <System.Diagnostics.DebuggerDisplay("{DebuggerDisplayValue}")> _
    Partial Public Class SettingsArgbValue
        Inherits SettingsValueBase

        Friend Overrides Function CreateCopy() As SettingsValueBase
            ' The copy passes through SetArgbValue again, so an empty source gives an empty copy
            ' and a filled one gets its own new byte list.
            Return New SettingsArgbValue(Name, Value)
        End Function

#Region " Values "
        Private _hasValue As Boolean

        Friend Overrides ReadOnly Property HasValue As Boolean
            Get
            Return _hasValue
            End Get
        End Property

        Private _value As List(Of Byte)

        Friend Sub New(name As String, value As Color)
            MyBase.New(name)
            SetArgbValue(value)
        End Sub

        Friend Sub New(name As String, reader As BinaryReader)
            MyBase.New(name)
            ' The stream must be just past the tag byte; the four ReadByte calls run left to
            ' right, matching the A, R, G, B order that WriteToStream writes.
            SetArgbValue(Color.FromArgb(reader.ReadByte(), reader.ReadByte(), reader.ReadByte(), reader.ReadByte()))
        End Sub


        Public ReadOnly Property Value As Color
            Get
                If _hasValue Then
                    Return Color.FromArgb(CInt(_value(0)), CInt(_value(1)), CInt(_value(2)), CInt(_value(3)))
                Else
                    Return Color.Empty
                End If
            End Get
        End Property

        Friend Function GetComponents() As List(Of Int32)
            Return New List(Of Int32)(4) From {CInt(_value(0)), CInt(_value(1)), CInt(_value(2)), CInt(_value(3))}
        End Function

        Public Sub SetValue(value As Color)
            SetArgbValue(value)
        End Sub

        Public Overrides ReadOnly Property ValueAsObject As Object
            Get
                ' Returns the internal byte list itself rather than a Color, and Nothing when no
                ' value is set.
                Return _value
            End Get
        End Property
#End Region

#Region " Implementation "
        Private Sub SetArgbValue(ByVal value As Color)
            ' Only Color.Empty clears the value; any other color is kept as its four components.
            If value = Color.Empty Then
                _hasValue = False
                _value = Nothing
            Else
                _hasValue = True
                _value = New List(Of Byte)(4)
                _value.Add(value.A)
                _value.Add(value.R)
                _value.Add(value.G)
                _value.Add(value.B)
            End If
        End Sub

        Friend Overrides Sub WriteToStream(ByVal writer As BinaryWriter)
            ' Tag byte 1 marks the ARGB kind; for A=255, R=10, G=20, B=30 the record is the five
            ' bytes 1, 255, 10, 20, 30.
            writer.Write(CByte(1))

            ' write components values in ARGB order
            writer.Write(_value(0))   ' A
            writer.Write(_value(1))   ' R
            writer.Write(_value(2))   ' G
            writer.Write(_value(3))   ' B
        End Sub
#End Region


#Region " Debugger display "
        Public ReadOnly Property DebuggerDisplayValue As String
            Get
                ' the question mark will cause a conditional expression, which dramatically increases the 
                ' cognitive load since we have to keep track of another condition in our heads.
                ' so we need to write a code without question mark.
                Dim vstr As String = String.Empty
                If _hasValue Then
                    ' Shows the raw component bytes in A, R, G, B order, for example "Background =
                    ' 255, 10, 20, 30".
                    vstr = String.Format("{0}, {1}, {2}, {3}", _value(0), _value(1), _value(2), _value(3))
                Else
                    vstr = "<null>"
                End If

                Return String.Format("{0} = {1}", Name, vstr)
            End Get
        End Property
#End Region

    End Class
End Namespace
