' Keeps the BuiltInTemplate items of one template section in a list that callers fill directly.
' ItemsAsBase exposes the same list to base-class code as a read-only wrapper, and SectionType
' reports BuiltInTemplates.
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem

Namespace TemplateSection
    Public NotInheritable Class BuiltInTemplates
        Inherits TemplateSectionBase

        Public ReadOnly Property Items As New List(Of BuiltInTemplate)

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

        Public Overrides ReadOnly Property ItemsAsBase As IEnumerable(Of TemplateItemBase)
            Get
                ' The wrapper tracks the live list, so items added later show through it, but it
                ' offers no way to add items.
                Return Items.AsReadOnly
            End Get
        End Property

        Public Overrides ReadOnly Property SectionType As TemplateSections
            Get
                Return TemplateSections.BuiltInTemplates
            End Get
        End Property
    End Class
End Namespace
