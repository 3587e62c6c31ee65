' Stores SetRowViewAppearanceBasedOnBooleanValue items as a template section of the
' SetAppearancesForRowViewsBasedOnBooleanValues type. It is empty only with zero items and is
' always valid.
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem

Namespace TemplateSection
    Public Class SetAppearancesForRowViewsBasedOnBooleanValues
        Inherits TemplateSectionBase
        ' PROPERTIES
        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return Me.Items.Count = 0
            End Get
        End Property

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                ' No check is made on Items or their contents, so this section reports valid
                ' whether it is empty or holds items.
                Return True
            End Get
        End Property

        Public ReadOnly Property Items As New List(Of SetRowViewAppearanceBasedOnBooleanValue)

        Public Overrides ReadOnly Property ItemsAsBase As IEnumerable(Of TemplateItemBase)
            Get
                Return _Items.AsReadOnly()
            End Get
        End Property

        Public Overrides ReadOnly Property SectionType As TemplateSections
            Get
                Return TemplateSections.SetAppearancesForRowViewsBasedOnBooleanValues
            End Get
        End Property

    End Class
End Namespace
