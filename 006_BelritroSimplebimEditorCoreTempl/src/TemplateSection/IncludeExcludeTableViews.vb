' Keeps IncludeExcludeTableView items as a template section that is empty only when it has no
' items and is always valid.
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem

Namespace TemplateSection
    Public Class IncludeExcludeTableViews
        Inherits TemplateSectionBase

        'PROPERTIES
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

        Public ReadOnly Property Items As New List(Of IncludeExcludeTableView)

        Public Overrides ReadOnly Property ItemsAsBase As IEnumerable(Of TemplateItemBase)
            Get
                Return _Items.AsReadOnly()
            End Get
        End Property

        Public Overrides ReadOnly Property SectionType As TemplateSections
            Get
                ' The reported section type is IncludeExcludeRowViewsBasedOnTableView, whose name
                ' differs from this class name. Match on this value when looking up the section by
                ' type.
                Return TemplateSections.IncludeExcludeRowViewsBasedOnTableView
            End Get
        End Property

    End Class
End Namespace
