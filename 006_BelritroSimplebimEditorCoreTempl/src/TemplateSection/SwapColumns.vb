' Holds a template's column swap items in a plain list that callers fill through Items, and hands
' them to the shared section logic.
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem

Namespace TemplateSection
Public Class SwapColumns
    Inherits TemplateSectionBase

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

    Public ReadOnly Property Items As New List(Of TemplateItem.SwapColumns)

    Public Overrides ReadOnly Property ItemsAsBase As IEnumerable(Of TemplateItemBase)
        Get
            ' The read-only wrapper reflects later additions to Items, because it is built over
            ' the same list rather than a copy.
            Return Me.Items.AsReadOnly()
        End Get
    End Property

    Public Overrides ReadOnly Property SectionType As TemplateSections
        Get
            Return TemplateSections.SwapColumns
        End Get
    End Property
End Class
End Namespace
