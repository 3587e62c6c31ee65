' Holds SetRowViewAppearanceBasedOnStringValues items as a template section that reports
' SetAppearancesForRowViewsBasedOnStringValues. It is empty when no items are present and valid in
' every case.
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem

Namespace TemplateSection
    Public Class SetAppearanceForRowViewBasedOnStringValues
        Inherits TemplateSectionBase

        'PROPERTIES
        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                ' Only the item count matters here, whatever the items themselves contain, so one
                ' item of any kind makes the section non-empty.
                Return Items.Count = 0
            End Get
        End Property

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property Items As New List(Of SetRowViewAppearanceBasedOnStringValues)

        Public Overrides ReadOnly Property ItemsAsBase As IEnumerable(Of TemplateItemBase)
            Get
                Return _Items.AsReadOnly()
            End Get
        End Property

        Public Overrides ReadOnly Property SectionType As TemplateSections
            Get
                Return TemplateSections.SetAppearancesForRowViewsBasedOnStringValues
            End Get
        End Property

    End Class
End Namespace
