' Wraps a list of TemplateItem.IncludeExcludeRowViewsBasedOnStringValues items as a template
' section of the matching section type. Emptiness follows only the item count, and IsValid is
' always True.
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem

Namespace TemplateSection
    Public Class IncludeExcludeRowViewsBasedOnStringValues
        Inherits TemplateSectionBase

        ' PROPERTIES
        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return Me.Items.Count = 0
            End Get
        End Property

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property Items As New List(Of TemplateItem.IncludeExcludeRowViewsBasedOnStringValues)

        Public Overrides ReadOnly Property ItemsAsBase As IEnumerable(Of TemplateItemBase)
            Get
                ' AsReadOnly builds a new wrapper on each call over the same list, so items added
                ' to Items later still show through it. Consumers cannot add or remove items
                ' through this view.
                Return _Items.AsReadOnly()
            End Get
        End Property

        Public Overrides ReadOnly Property SectionType As TemplateSections
            Get
                Return TemplateSections.IncludeExcludeRowViewsBasedOnStringValues
            End Get
        End Property

    End Class
End Namespace
