' Wraps a list of AssignGroupToGroupCategory items as one template section. Callers fill Items
' directly. Base-class code reads the items through the read-only ItemsAsBase view, judges
' emptiness by the list count and identifies the section by a fixed enum value.
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem

Namespace TemplateSection
    Public Class AssignGroupsToGroupCategories
        Inherits TemplateSectionBase
        Public ReadOnly Property Items As New List(Of AssignGroupToGroupCategory)

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return Items.Count = 0
            End Get
        End Property

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                ' No item is checked, so the section counts as valid even when it is empty or
                ' partly filled.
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
                Return TemplateSections.AssignGroupsToGroupCategories
            End Get
        End Property
    End Class
End Namespace
