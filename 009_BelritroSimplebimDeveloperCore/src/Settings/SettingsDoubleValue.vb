' Holds a double-precision setting that always counts as having a value. The reader constructor
' takes eight bytes with ReadDouble and chains to the value constructor. WriteToStream writes a
' tag byte of 3 followed by the same eight bytes, so a written record reads back to the same
' value.
Imports System.IO

Namespace Settings
    <System.Diagnostics.DebuggerDisplay("{DebuggerDisplayValue}")> _
    Partial Public Class SettingsDoubleValue
        Inherits SettingsValueBase

        Friend Overrides Function CreateCopy() As SettingsValueBase
            Return New SettingsDoubleValue(Name, Value)
        End Function

#Region " Values "
        Friend Overrides ReadOnly Property HasValue As Boolean
            Get
            ' A Double cannot be null, so even 0 counts as a set value.
            Return True
            End Get
        End Property

        Private _value As Double

        Friend Sub New(name As String, value As Double)
            MyBase.New(name)
            _value = value
        End Sub

        Friend Sub New(name As String, reader As BinaryReader)
            Me.New(name, reader.ReadDouble())
        End Sub

        Public Property Value As Double
            Get
                Return _value
            End Get
            Set(ByVal value As Double)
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
            ' Tag 3 identifies the double kind; the record is nine bytes in all, one tag byte plus
            ' eight for the IEEE 754 value.
            writer.Write(CByte(3))
            writer.Write(Value)
        End Sub
#End Region


#Region " Debugger display "
        Public ReadOnly Property DebuggerDisplayValue As String
            Get
                Return String.Format("{0} = {1}", Name, Value.ToString)
            End Get
        End Property
#End Region
    End Class
End Namespace
