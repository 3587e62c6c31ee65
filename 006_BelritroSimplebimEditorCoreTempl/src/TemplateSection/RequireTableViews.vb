' Collects RequireTableView items as a RequireTableViews template section. It is empty exactly
' when the list holds no items, and it is always valid.
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem

Namespace TemplateSection
    Public Class RequireTableViews
        Inherits TemplateSectionBase

        ' PROPERTIES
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

        Public ReadOnly Property Items As New List(Of RequireTableView)

        Public Overrides ReadOnly Property ItemsAsBase As IEnumerable(Of TemplateItemBase)
            Get
                ' Returns a read-only wrapper over the live list, so the items can be enumerated
                ' as TemplateItemBase but the list cannot be changed through this view.
                Return _Items.AsReadOnly()
            End Get
        End Property

        Public Overrides ReadOnly Property SectionType As TemplateSections
            Get
                Return TemplateSections.RequireTableViews
            End Get
        End Property

    End Class
End Namespace
