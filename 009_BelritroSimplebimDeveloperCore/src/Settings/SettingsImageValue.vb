' Holds an optional image setting, where a null image means no value. Serialization uses the type
' converter registered for Image. WriteToStream converts the image to a byte array and writes a
' kind tag, a 32-bit length and the bytes. The reader constructor reads the length, takes that
' many bytes and converts them back to an Image.
Imports System.IO
Imports System.Drawing
Imports System.ComponentModel

Namespace Settings
    <System.Diagnostics.DebuggerDisplay("{DebuggerDisplayValue}")> _
    Partial Public Class SettingsImageValue
        Inherits SettingsValueBase

        Friend Overrides Function CreateCopy() As SettingsValueBase
            ' The copy receives the same Image reference, so both settings share one image object.
            Return New SettingsImageValue(Name, Value)
        End Function

#Region " Values "
        Friend Overrides ReadOnly Property HasValue As Boolean
            Get
            Return _value IsNot Nothing
            End Get
        End Property

        Private _value As Image

        Friend Sub New(name As String, Optional value As Image = Nothing)
            MyBase.New(name)
            _value = value
        End Sub

        Friend Sub New(name As String, reader As BinaryReader)
            MyBase.New(name)
            ' The Int32 length is read first because ReadBytes needs the count, which matches the
            ' length-then-body order of WriteToStream.
            _value = CType(TypeDescriptor.GetConverter(GetType(Image)).ConvertFrom(reader.ReadBytes(reader.ReadInt32())), Image)
        End Sub

        Public Property Value As Image
            Get
                Return _value
            End Get
            Set(ByVal value As Image)
                _value = value
            End Set
        End Property

        Public Overrides ReadOnly Property ValueAsObject As Object
            Get
                Return _value
            End Get
        End Property
#End Region

#Region " Implementation "
        Friend Overrides Sub WriteToStream(ByVal writer As BinaryWriter)
            Dim body As Byte()

            writer.Write(CByte(ValueKind.Image))
            body = CType(TypeDescriptor.GetConverter(GetType(Image)).ConvertTo(_value, GetType(Byte())), Byte())
            ' The length prefix tells the reader where the image bytes end; a 1,200-byte body is
            ' written after the tag as 4 length bytes and then 1,200 image bytes.
            writer.Write(body.Length)
            writer.Write(body)
        End Sub
#End Region


#Region " Debugger display "
        Public ReadOnly Property DebuggerDisplayValue As String
            Get
                ' the question mark will cause a conditional expression, which dramatically increases the 
                ' cognitive load since we have to keep track of another condition in our heads.
                ' so we need to write a code without question mark.
                Dim vstr As String
                If _value Is Nothing Then
                    vstr = "<null>"
                Else
                    vstr = "<image>"
                End If

                ' Unlike the other kinds, this text leaves out the setting name and shows only
                ' whether an image is present.
                Return vstr
            End Get
        End Property
#End Region

    End Class
End Namespace
