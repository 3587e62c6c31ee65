Namespace TemplateItem
    Public Class IfcFileMark
        Inherits SettingsItemBase

        Public Property Value As String

        ''' <summary>
        ''' A mark needs text. Whitespace alone still counts as valid.
        ''' </summary>
        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                Return Not String.IsNullOrEmpty(Me.Value)
            End Get
        End Property


    End Class
End Namespace
