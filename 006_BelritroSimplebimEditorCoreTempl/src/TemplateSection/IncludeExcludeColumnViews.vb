' Holds IncludeExcludeColumnView items for one template section in a list that callers fill.
' Generic section code reads them through a read-only wrapper, checks emptiness by the count and
' identifies the section by its enum value.
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem

Namespace TemplateSection
    Public Class IncludeExcludeColumnViews
        Inherits TemplateSectionBase
        Public ReadOnly Property Items As New List(Of IncludeExcludeColumnView)

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return Items.Count = 0
            End Get
        End Property

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                ' No item validation happens here, so the section is always reported valid.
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
                Return TemplateSections.IncludeExcludeColumnViews
            End Get
        End Property
    End Class
End Namespace
