' Stores IfcImportConfiguration items for one template section in a list that callers fill
' directly. ItemsAsBase hands base-class code a read-only wrapper, and SectionType reports the
' singular IfcImportConfiguration enum value.
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem

Namespace TemplateSection
    Public NotInheritable Class IfcImportConfigurations
        Inherits TemplateSectionBase
        Public ReadOnly Property Items As New List(Of IfcImportConfiguration)

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                ' Empty means no configurations were added, and IsValid stays True either way.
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
                Return Items.AsReadOnly
            End Get
        End Property

        Public Overrides ReadOnly Property SectionType As TemplateSections
            Get
                Return TemplateSections.IfcImportConfiguration
            End Get
        End Property
    End Class
End Namespace
