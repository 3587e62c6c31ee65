' Holds a named list of strings as one settings entry. It is built from a sequence, read back from
' a binary stream, copied, and written as a type byte, an Int32 count and each string in
' BinaryWriter's length-prefixed form. The reading constructor starts at the count, so whoever
' calls it must already have consumed the type byte and must supply the name.
Imports System.IO

Namespace Settings
    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Public Class SettingsStringListValue
        Inherits SettingsValueBase

        Private _value As List(Of String)

        Friend Sub New(ByVal name As String, ByVal value As IEnumerable(Of String))
            MyBase.New(name)
            ' Passing Nothing here makes the List constructor throw ArgumentNullException. Only
            ' SetValue maps Nothing to an empty list.
            Me._value = New List(Of String)(value)
        End Sub

        Friend Sub New(ByVal name As String, ByVal reader As BinaryReader)
            MyBase.New(name)
            Me._value = New List(Of String)()
            ' ReadString undoes the length prefix that BinaryWriter.Write(String) adds in
            ' WriteToStream, so entries round-trip unchanged.
            For i As Integer = 1 To reader.ReadInt32()
                Me._value.Add(reader.ReadString())
            Next
        End Sub

        Friend Overrides Function CreateCopy() As SettingsValueBase
            ' Strings are immutable, so copying the list alone keeps the copy independent of this
            ' instance.
            Return New SettingsStringListValue(Me.Name, New List(Of String)(Me._value))
        End Function

        Friend Overrides ReadOnly Property HasValue As Boolean
            Get
                Return Me._value IsNot Nothing AndAlso Me._value.Count > 0
            End Get
        End Property

        Public ReadOnly Property Value As List(Of String)
            Get
                Return Me._value
            End Get
        End Property

        ''' <summary>
        ''' Nothing becomes an empty list rather than Nothing, so HasValue reports False and
        ''' WriteToStream writes a zero count.
        ''' </summary>
        Public Sub SetValue(ByVal value As IEnumerable(Of String))
            If value Is Nothing Then
                Me._value = New List(Of String)()
            Else
                Me._value = New List(Of String)(value)
            End If
        End Sub

        Public Overrides ReadOnly Property ValueAsObject As Object
            Get
                Return Me._value
            End Get
        End Property

        Friend Overrides Sub WriteToStream(ByVal writer As BinaryWriter)
            writer.Write(CByte(8))
            writer.Write(Me._value.Count)
            For Each str As String In Me._value
                writer.Write(str)
            Next
        End Sub

        Public ReadOnly Property DebuggerDisplayValue As String
            Get
                Dim ar As String = String.Empty
                For Each str As String In Me.Value
                    ' The separator depends on the text built so far, so leading empty entries
                    ' leave no mark: ("", "b", "c") shows as Name = b,c.
                    If Not String.IsNullOrEmpty(ar) Then
                        ar = ar & ","
                    End If
                    ar = ar & str
                Next
                Return String.Format("{0} = {1}", Me.Name, ar)
            End Get
        End Property

    End Class
End Namespace
