' Holds an editable list of IncludeExcludeRowViewsBasedOnBooleanValue items as one template
' section. The section is empty only when that list has no entries, it is always valid, and it
' always reports the IncludeExcludeRowViewsBasedOnBooleanValues section type.
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem

Namespace TemplateSection
    Public Class IncludeExcludeRowViewsBasedOnBooleanValues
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

        ''' <summary>
        ''' Callers add and remove items directly on this list. The property cannot be reassigned,
        ''' so the same list lives as long as the section.
        ''' </summary>
        Public ReadOnly Property Items As New List(Of IncludeExcludeRowViewsBasedOnBooleanValue)

        Public Overrides ReadOnly Property ItemsAsBase As IEnumerable(Of TemplateItemBase)
            Get
                Return _Items.AsReadOnly()
            End Get
        End Property

        Public Overrides ReadOnly Property SectionType As TemplateSections
            Get
                Return TemplateSections.IncludeExcludeRowViewsBasedOnBooleanValues
            End Get
        End Property
    End Class
End Namespace
