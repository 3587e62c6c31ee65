' Holds a named URI as a settings entry but keeps it as text. The setter stores Uri.ToString(),
' the getter parses a new Uri from that text on every read, and the stream forms carry only the
' string after a type byte.
Imports System.IO

Namespace Settings
    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Partial Public Class SettingsUriValue
        Inherits SettingsValueBase

        Private _value As String

        Friend Sub New(name As String, value As Uri)
            MyBase.New(name)
            Me.Value = value
        End Sub

        Friend Sub New(name As String, reader As BinaryReader)
            MyBase.New(name)
            ' The text is stored as read, without parsing, so it only becomes a Uri when Value is
            ' read.
            Me._value = reader.ReadString()
        End Sub

        Friend Overrides Function CreateCopy() As SettingsValueBase
            Return New SettingsUriValue(Me.Name, Me.Value)
        End Function

        Friend Overrides ReadOnly Property HasValue As Boolean
            Get
                Return Not String.IsNullOrWhiteSpace(Me._value)
            End Get
        End Property

        Public Property Value As Uri
            Get
                If Me._value Is Nothing Then
                    Return Nothing
                End If
                ' Each read builds a new Uri instance, so two reads give equal but separate
                ' objects.
                Return New Uri(Me._value)
            End Get
            Set(ByVal value As Uri)
                If value Is Nothing Then
                    Me._value = Nothing
                Else
                    Me._value = value.ToString()
                End If
            End Set
        End Property

        Public Overrides ReadOnly Property ValueAsObject As Object
            Get
                ' This returns the stored text, not a Uri, unlike Value.
                Return Me._value
            End Get
        End Property

        Friend Overrides Sub WriteToStream(ByVal writer As BinaryWriter)
            writer.Write(CByte(11))
            writer.Write(Me._value)
        End Sub

        Public ReadOnly Property DebuggerDisplayValue As String
            Get
                ' With no stored text the display is just the name. Otherwise Value parses the
                ' text again for the display.
                If Me._value Is Nothing Then
                    Return String.Format("{0}", Me.Name)
                Else
                    Return String.Format("{0} = {1}", Me.Name, Me.Value)
                End If
            End Get
        End Property

    End Class
End Namespace
