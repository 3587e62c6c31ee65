' Holds a single named string as a settings entry, read from or written to a binary stream as a
' type byte followed by the string in BinaryWriter's length-prefixed form.
Imports System.IO

Namespace Settings
    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Partial Public Class SettingsTextValue
        Inherits SettingsValueBase

        Private _value As String

        Friend Sub New(name As String, value As String)
            MyBase.New(name)
            Me._value = value
        End Sub

        Friend Sub New(name As String, reader As BinaryReader)
            ' This reads the string and reuses the value constructor. The caller must already have
            ' read the type byte.
            Me.New(name, reader.ReadString())
        End Sub

        Friend Overrides Function CreateCopy() As SettingsValueBase
            ' Strings are immutable, so sharing the same instance with the copy is enough.
            Return New SettingsTextValue(Me.Name, Me.Value)
        End Function

        Friend Overrides ReadOnly Property HasValue As Boolean
            Get
                ' Nothing, an empty string and whitespace-only text all count as no value.
                Return Not String.IsNullOrWhiteSpace(Me._value)
            End Get
        End Property

        Public Property Value As String
            Get
                Return Me._value
            End Get
            Set(ByVal value As String)
                Me._value = value
            End Set
        End Property

        Public Overrides ReadOnly Property ValueAsObject As Object
            Get
                Return Me._value
            End Get
        End Property

        Friend Overrides Sub WriteToStream(ByVal writer As BinaryWriter)
            writer.Write(CByte(10))
            writer.Write(Me.Value)
        End Sub

        Public ReadOnly Property DebuggerDisplayValue As String
            Get
                Return String.Format("{0} = {1}", Me.Name, Me.Value)
            End Get
        End Property

    End Class
End Namespace
