' Holds DefineGroupBasedOnPropertyValues items for one template section in a list that callers
' fill. It exposes them to base-class code read-only through ItemsAsBase and names the section
' through SectionType.
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem

Namespace TemplateSection
    Public NotInheritable Class DefineGroupsBasedOnPropertyValues
        Inherits TemplateSectionBase
        Public ReadOnly Property Items As New List(Of DefineGroupBasedOnPropertyValues)

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return Items.Count = 0
            End Get
        End Property

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                ' Validity is constant because no item is inspected, so an empty or partly filled
                ' list is still reported valid.
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property ItemsAsBase As IEnumerable(Of TemplateItemBase)
            Get
                Return Items.AsReadOnly
            End Get
        End Property

        Public Overrides ReadOnly Property SectionType As TemplateSections
            Get
                Return TemplateSections.DefineGroupsBasedOnPropertyValues
            End Get
        End Property
    End Class
End Namespace
