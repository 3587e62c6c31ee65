' Holds one key/value pair in the text form "key=value": the constructor splits it and ToString
' rebuilds it, leaving out "=" when the value is empty.
Namespace TemplateItem
    <Diagnostics.DebuggerDisplay("{ToString}")>
    Public Class MetadataItem
        Public Property Key As String
        Public Property Value As String

        Public Overrides Function ToString() As String
            If Not String.IsNullOrEmpty(Key) Then
                If Not String.IsNullOrEmpty(Value) Then
                    Return String.Format("{0}={1}", Key, Value)
                End If
                Return Key
            End If
            Return String.Empty
        End Function

        Public ReadOnly Property IsValid As Boolean
            Get
                ' A pair with only a value, as parsed from "=x", is invalid.
                Return Not String.IsNullOrEmpty(Key)
            End Get
        End Property

        Public Sub New(keyAndValue As String)
            ' "key=value", the form ToString writes; text without "=" is a key alone.
            Dim index = If(keyAndValue, String.Empty).IndexOf("="c)
            If index < 0 Then
                Me.Key = keyAndValue
            Else
                ' Splits at the first "=", so "a=b=c" gives key "a" and value "b=c".
                Me.Key = keyAndValue.Substring(0, index)
                Me.Value = keyAndValue.Substring(index + 1)
            End If
        End Sub
    End Class
End Namespace
