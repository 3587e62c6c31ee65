Imports Belritro.Simplebim.Editor.Core.Template.TemplateSection

Namespace TemplateItem

    ''' <summary>
    ''' Settings item pairing one TemplateSection.ModelAuthor key with a string value; both
    ''' properties stay writable after construction, so IsValid reflects whatever Key holds when it
    ''' is read.
    ''' </summary>
    Public Class ModelAuthor

        Inherits SettingsItemBase

        Public Property Key As TemplateSection.ModelAuthor.Keys
        Public Property Value As String


        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                ' An undefined integer value cast to Keys fails validation; Value is never
                ' checked.
                Return [Enum].IsDefined(GetType(TemplateSection.ModelAuthor.Keys), Me.Key)
            End Get
        End Property


        ''' <summary>
        ''' Stores the arguments as given without checks, so an out-of-range key or a Nothing value
        ''' is accepted here and only the bad key later shows through IsValid.
        ''' </summary>
        Public Sub New(key As TemplateSection.ModelAuthor.Keys, value As String)
            Me.Key = key
            Me.Value = value
        End Sub
    End Class

End Namespace
