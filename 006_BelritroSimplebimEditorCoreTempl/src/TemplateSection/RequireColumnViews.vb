' Collects RequireColumnView items as a RequireColumnViews template section. Its emptiness depends
' only on the item count, and IsValid never returns False.
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem

Namespace TemplateSection
    Public Class RequireColumnViews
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

        ''' <summary>
        ''' The list is created with the section and cannot be replaced, only changed in place.
        ''' ItemsAsBase exposes these same items.
        ''' </summary>
        Public ReadOnly Property Items As New List(Of RequireColumnView)

        Public Overrides ReadOnly Property ItemsAsBase As IEnumerable(Of TemplateItemBase)
            Get
                Return _Items.AsReadOnly()
            End Get
        End Property

        Public Overrides ReadOnly Property SectionType As TemplateSections
            Get
                Return TemplateSections.RequireColumnViews
            End Get
        End Property

    End Class
End Namespace
