Imports Belritro.Simplebim.Editor.Core.Template.TemplateSection

Namespace TemplateItem

    ''' <summary>
    ''' Settings item pairing one TemplateSection.ModelLicense key with a string value; both
    ''' properties are publicly settable, so validity can change after construction if Key is
    ''' reassigned.
    ''' </summary>
    Public Class ModelLicense

        Inherits SettingsItemBase

        Public Property Key As TemplateSection.ModelLicense.Keys
        Public Property Value As String


        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                ' An undefined integer value cast to Keys fails validation; Value is never
                ' checked.
                Return [Enum].IsDefined(GetType(TemplateSection.ModelLicense.Keys), Me.Key)
            End Get
        End Property


        ''' <summary>
        ''' Stores the arguments unchecked; an undefined key or Nothing value is accepted, and only
        ''' the key is later judged by IsValid.
        ''' </summary>
        Public Sub New(key As TemplateSection.ModelLicense.Keys, value As String)
            Me.Key = key
            Me.Value = value
        End Sub
    End Class

End Namespace
