' Lists the DependsOnTemplate items of one template section, and callers append to Items. The
' overrides let generic section code test emptiness, read the items read-only and tell the section
' apart by its enum value.
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem

Namespace TemplateSection
    Public NotInheritable Class DependsOnTemplates
        Inherits TemplateSectionBase

        Public ReadOnly Property Items As New List(Of DependsOnTemplate)

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return Items.Count = 0
            End Get
        End Property

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property ItemsAsBase As IEnumerable(Of TemplateItem.TemplateItemBase)
            Get
                ' Returns a wrapper over the live list rather than a copy, so it reflects later
                ' changes.
                Return Items.AsReadOnly
            End Get
        End Property

        Public Overrides ReadOnly Property SectionType As TemplateSections
            Get
                Return TemplateSections.DependsOnTemplates
            End Get
        End Property
    End Class
End Namespace
