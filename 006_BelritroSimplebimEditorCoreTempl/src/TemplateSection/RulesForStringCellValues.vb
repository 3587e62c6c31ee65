' Collects TemplateItem.RulesForStringCellValues entries for one template section; the name is
' qualified because the item type has the same name as this class. Base-class code reads them
' read-only through ItemsAsBase.
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem

Namespace TemplateSection
    Public Class RulesForStringCellValues
        Inherits TemplateSectionBase
        Public ReadOnly Property Items As New List(Of TemplateItem.RulesForStringCellValues)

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

        Public Overrides ReadOnly Property ItemsAsBase As IEnumerable(Of TemplateItemBase)
            Get
                ' This is a wrapper over the live list, not a copy, so later additions show
                ' through it, but it cannot be used to add items.
                Return Items.AsReadOnly
            End Get
        End Property

        Public Overrides ReadOnly Property SectionType As TemplateSections
            Get
                Return TemplateSections.RulesForStringCellValues
            End Get
        End Property
    End Class
End Namespace
