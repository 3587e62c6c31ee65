' Collects TemplateItem.CopyCellValues entries for one template section; the name is qualified
' because the item type shares this class's name. Base-class code sees the list through a
' read-only wrapper keyed by the CopyCellValues section type.
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem

Namespace TemplateSection
    Public NotInheritable Class CopyCellValues
        Inherits TemplateSectionBase
        Public ReadOnly Property Items As New List(Of TemplateItem.CopyCellValues)

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                ' A section with no items reports empty, and its validity does not depend on this.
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
                Return TemplateSections.CopyCellValues
            End Get
        End Property
    End Class
End Namespace
