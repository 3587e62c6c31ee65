' Gathers TemplateItem.Enrichment entries for the Enrichment template section; the name is
' qualified because the item type shares this class's name. Generic section code reaches them
' through the read-only ItemsAsBase view.
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem

Namespace TemplateSection
    Public NotInheritable Class Enrichment
        Inherits TemplateSectionBase
        Public ReadOnly Property Items As New List(Of TemplateItem.Enrichment)

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                ' Emptiness follows only the item count, and IsValid below returns True
                ' regardless.
                Return Items.Count = 0
            End Get
        End Property

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property ItemsAsBase As IEnumerable(Of TemplateItemBase)
            Get
                Return Items.AsReadOnly
            End Get
        End Property

        Public Overrides ReadOnly Property SectionType As TemplateSections
            Get
                Return TemplateSections.Enrichment
            End Get
        End Property
    End Class
End Namespace
