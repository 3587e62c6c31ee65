Imports System.IO

Namespace Settings

    ''' <summary>
    ''' SettingsValueBase derived class wrapping a Boolean value
    ''' </summary>
    ''' <remarks></remarks>
    <System.Diagnostics.DebuggerDisplay("{DebuggerDisplayValue}")>
    Public Class SettingsBooleanValue
        Inherits SettingsValueBase

#Region "PROPERTIES"

        Private _value As Boolean

        ''' <summary>
        ''' The value
        ''' </summary>
        Public Property Value As Boolean
            Get
                Return Me._value
            End Get
            Set(value As Boolean)
                Me._value = value
            End Set
        End Property

        Public Overrides ReadOnly Property ValueAsObject As Object
            Get
                Return Me._value
            End Get
        End Property

#End Region

#Region "CONSTRUCTOR"

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        ''' <param name="name">The name of the value.</param>
        Public Sub New(name As String)

            MyBase.New(name)

        End Sub

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        ''' <param name="name">The name of the value.</param>
        ''' <param name="value">The work value.</param>
        Public Sub New(name As String, value As Boolean)

            Me.New(name)

            Me.Value = value

        End Sub

        Friend Sub New(name As String, reader As BinaryReader)
            Me.New(name, reader.ReadBoolean())
        End Sub

#End Region

#Region "PRIVATE METHODS"

        Friend Overrides Sub WriteToStream(writer As BinaryWriter)
            writer.Write(CByte(2))
            writer.Write(Me.Value)
        End Sub

#End Region

#Region "INTERNAL METHODS"

        ''' <summary>
        ''' Returns a new copy of the current instance
        ''' </summary>
        ''' <returns>Returns a new copy of the current instance</returns>
        Friend Overrides Function CreateCopy() As SettingsValueBase
            Return New SettingsBooleanValue(Me.Name, Me.Value)
        End Function

        Friend Overrides ReadOnly Property HasValue As Boolean
            Get
            Return True
            End Get
        End Property

#End Region

#Region "DEBUGGER DISPLAY VALUE"

        ''' <summary>
        ''' DebuggerDisplay Value.
        ''' </summary>
        Public ReadOnly Property DebuggerDisplayValue As String
            Get
                Return String.Format("Boolean Value: {0}, {1}", Me.Name, Me.Value.ToString())
            End Get
        End Property

#End Region

    End Class

End Namespace
