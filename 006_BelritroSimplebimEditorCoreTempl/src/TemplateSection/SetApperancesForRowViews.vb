' Stores SetRowViewAppearance items as a template section that is empty only when the list has no
' items and is always valid.
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem

Namespace TemplateSection
    Public Class SetApperancesForRowViews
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

        Public ReadOnly Property Items As New List(Of SetRowViewAppearance)

        Public Overrides ReadOnly Property ItemsAsBase As IEnumerable(Of TemplateItemBase)
            Get
                Return _Items.AsReadOnly()
            End Get
        End Property

        Public Overrides ReadOnly Property SectionType As TemplateSections
            Get
                ' The reported type is SetAppearancesForRowViewsBasedOnTableView, whose name
                ' differs from this class's name. Look the section up by this value, not by the
                ' class name.
                Return TemplateSections.SetAppearancesForRowViewsBasedOnTableView
            End Get
        End Property

    End Class
End Namespace
