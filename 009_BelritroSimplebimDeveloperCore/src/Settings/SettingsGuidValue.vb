' Keeps a GUID setting in its string form and converts between string and Guid at the Value
' property. The value is written as a tag byte of 4 followed by BinaryWriter's length-prefixed
' string. ReadString in the reader constructor reads that string back unchanged.
Imports System.IO

Namespace Settings
    <System.Diagnostics.DebuggerDisplay("{DebuggerDisplayValue}")> _
    Partial Public Class SettingsGuidValue
        Inherits SettingsValueBase

        Friend Overrides Function CreateCopy() As SettingsValueBase
            Return New SettingsGuidValue(Name, Value)
        End Function

#Region " Values "
        Friend Overrides ReadOnly Property HasValue As Boolean
            Get
            Return True
            End Get
        End Property

        Private _value As String

        Friend Sub New(name As String, value As Guid)
            MyBase.New(name)
            Me.Value = value
        End Sub

        Friend Sub New(name As String, reader As BinaryReader)
            MyBase.New(name)
            ' The string is stored as read and is not parsed here; it becomes a Guid only when
            ' Value is read.
            _value = reader.ReadString()
        End Sub

        Public Property Value As Guid
            Get
                Return New Guid(_value)
            End Get
            Set(ByVal value As Guid)
                ' ToString gives the default hyphenated 36-character form, which the Guid(String)
                ' constructor in the getter parses back.
                _value = value.ToString
            End Set
        End Property

        Public Overrides ReadOnly Property ValueAsObject As Object
            Get
                ' Returns the stored string, not a Guid.
                Return _value
            End Get
        End Property
#End Region

#Region " Implementation "
        Friend Overrides Sub WriteToStream(ByVal writer As BinaryWriter)
            writer.Write(CByte(4))
            writer.Write(_value)
        End Sub
#End Region


#Region " Debugger display "
        Public ReadOnly Property DebuggerDisplayValue As String
            Get
                Return String.Format("{0} = {1}", Name, Value)
            End Get
        End Property
#End Region
    End Class
End Namespace
