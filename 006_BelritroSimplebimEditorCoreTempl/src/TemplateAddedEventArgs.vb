''' <summary>
''' Carries the key of an added template, set once when constructed and read-only afterwards.
''' </summary>
Public Class TemplateAddedEventArgs

    Private _key As String

    Friend Sub New(key As String)
        MyBase.New()
        _key = key
    End Sub

    Public ReadOnly Property Key As String
        Get
            Return _key
        End Get
    End Property
End Class
