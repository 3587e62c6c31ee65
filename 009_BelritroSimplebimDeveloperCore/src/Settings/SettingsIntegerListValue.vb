' Holds a named list of integers as one settings entry. It is built from a sequence or read back
' from a binary stream, copied for duplication, and written out as a type byte, an Int32 count and
' that many Int32 values. The reading constructor starts at the count, so the caller must already
' have read the type byte and must supply the name itself.
Imports System.IO

Namespace Settings
    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Public Class SettingsIntegerListValue
        Inherits SettingsValueBase

        Private _value As List(Of Integer)

        Friend Sub New(ByVal name As String, ByVal value As IEnumerable(Of Integer))
            MyBase.New(name)
            Me._value = New List(Of Integer)(value)
        End Sub

        Friend Sub New(ByVal name As String, ByVal reader As BinaryReader)
            MyBase.New(name)
            Me._value = New List(Of Integer)()
            ' The loop bound is read once, so a count of zero or below adds nothing. For a count
            ' of 3 the loop reads three more Int32 values, which is 12 bytes.
            For i As Integer = 1 To reader.ReadInt32()
                Me._value.Add(reader.ReadInt32())
            Next
        End Sub

        Friend Overrides Function CreateCopy() As SettingsValueBase
            ' The constructor copies the list it is given, so the copy never shares a list with
            ' this instance.
            Return New SettingsIntegerListValue(Me.Name, New List(Of Integer)(Me._value))
        End Function

        Friend Overrides ReadOnly Property HasValue As Boolean
            Get
                Return Me._value IsNot Nothing AndAlso Me._value.Count > 0
            End Get
        End Property

        Public ReadOnly Property Value As List(Of Integer)
            Get
                ' This returns the live list, so changes made through it alter this setting and
                ' what WriteToStream writes.
                Return Me._value
            End Get
        End Property

        ''' <summary>
        ''' Nothing becomes an empty list, which HasValue treats as undefined.
        ''' </summary>
        Public Sub SetValue(ByVal value As IEnumerable(Of Integer))
            If value Is Nothing Then
                Me._value = New List(Of Integer)()
            Else
                Me._value = New List(Of Integer)(value)
            End If
        End Sub

        Public Overrides ReadOnly Property ValueAsObject As Object
            Get
                Return Me._value
            End Get
        End Property

        Friend Overrides Sub WriteToStream(ByVal writer As BinaryWriter)
            writer.Write(CByte(6))
            writer.Write(Me._value.Count)
            For Each i As Integer In Me._value
                writer.Write(i)
            Next
        End Sub

        Public ReadOnly Property DebuggerDisplayValue As String
            Get
                Dim ar As String = String.Empty
                For Each i As Integer In Me.Value
                    If Not String.IsNullOrEmpty(ar) Then
                        ar = ar & ","
                    End If
                    ar = ar & CStr(i)
                Next
                Return String.Format("{0} = {1}", Me.Name, ar)
            End Get
        End Property

    End Class
End Namespace
