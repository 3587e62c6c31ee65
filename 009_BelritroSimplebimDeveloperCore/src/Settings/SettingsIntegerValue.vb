Namespace Settings
''' <summary>
''' 32bit signed integer variable representation
''' </summary>
<System.Diagnostics.DebuggerDisplay("{DebuggerDisplayValue}")>
Partial Public Class SettingsIntegerValue
    Inherits SettingsValueBase

    ''' <summary>
    ''' Creates copy of this object
    ''' </summary>
    ''' <returns>Object</returns>
    Friend Overrides Function CreateCopy() As SettingsValueBase
        ' Integer is a value type, so the copy's Value is independent of this one.
        Return New SettingsIntegerValue(Name, Value)
    End Function

    Friend Overrides ReadOnly Property HasValue As Boolean
        Get
        Return True
        End Get
    End Property

    ''' <summary>
    ''' 32bit signed integer variable Value
    ''' </summary>
    ''' <value>32bit signed integer</value>
    ''' <returns>32bit signed integer</returns>
    Public Property Value As Integer

    Friend Sub New(name As String, value As Integer)
        MyBase.New(name)
        Me.Value = value
    End Sub

    Friend Sub New(name As String, reader As IO.BinaryReader)
        Me.New(name, reader.ReadInt32())
    End Sub

    ''' <summary>
    ''' 32bit signed integer variable Value
    ''' </summary>
    ''' <value>32bit signed integer</value>
    ''' <returns>32bit signed integer</returns>
    Public Overrides ReadOnly Property ValueAsObject As Object
        Get
            ' Boxes Value, so each read returns a new object.
            Return Value
        End Get
    End Property

    ''' <summary>
    ''' Create binary representation
    ''' </summary>
    Friend Overrides Sub WriteToStream(writer As IO.BinaryWriter)
        ' The type code byte goes first, then the Integer as four little-endian bytes, so each
        ' record is five bytes.
        writer.Write(CByte(7))
        writer.Write(Value)
    End Sub

    ''' <summary>
    ''' Represents data in Special-Debugger-Display manner
    ''' </summary>
    ''' <value>Special text representation of Value</value>
    ''' <returns>Special text representation of Value</returns>
    Public ReadOnly Property DebuggerDisplayValue As String
        Get
            ' For example, Name "Count" with Value 5 shows "Integer: Count = 5".
            Return String.Format("Integer: {0} = {1}", Name, Value.ToString)
        End Get
    End Property
End Class
End Namespace
