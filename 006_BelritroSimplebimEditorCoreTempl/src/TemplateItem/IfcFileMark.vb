' Holds a single text value as a settings item, valid only when the text is neither Nothing nor
' empty.
Namespace TemplateItem
    Public Class IfcFileMark
        Inherits SettingsItemBase

        Public Property Value As String

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                Return Not String.IsNullOrEmpty(Me.Value)
            End Get
        End Property



        Public Sub New(value As String)
            Me.Value = value
        End Sub
    End Class
End Namespace
