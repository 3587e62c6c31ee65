''' <summary>
''' Carries the key of a deleted template, set once when constructed and read-only afterwards.
''' </summary>
Public Class TemplateDeletedEventArgs

    Private _key As String

    Public ReadOnly Property Key As String
        Get
            Return _key
        End Get
    End Property

    Friend Sub New(key As String)
        _key = key
    End Sub
End Class
