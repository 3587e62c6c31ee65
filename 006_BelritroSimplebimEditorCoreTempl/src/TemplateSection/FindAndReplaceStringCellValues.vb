' Holds find-and-replace string items for a section that has two placements, before copying and
' after copying. The placement is fixed at construction and decides which of two enum values
' SectionType reports, while the item list behaves like the other sections.
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem

Namespace TemplateSection
    Public NotInheritable Class FindAndReplaceStringCellValues
        Inherits TemplateSectionBase
        ''' <summary>
        ''' The constructor sets this once through the backing field, because the auto-property has
        ''' no setter.
        ''' </summary>
        Public ReadOnly Property BeforeOrAfterCopy As BeforeOrAfter

        Public ReadOnly Property Items As New List(Of TemplateItem.FindAndReplaceStringCellValues)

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
                Return Items.AsReadOnly
            End Get
        End Property

        Public Overrides ReadOnly Property SectionType As TemplateSections
            Get
                ' Any value other than Before falls to the Else branch and selects the after-copy
                ' section type.
                If BeforeOrAfterCopy = BeforeOrAfter.Before Then
                    Return TemplateSections.FindAndReplaceStringCellValues_BeforeCopy
                Else
                    Return TemplateSections.FindAndReplaceStringCellValues_AfterCopy
                End If
            End Get
        End Property

        Public Sub New(beforeOrAfterCopy As BeforeOrAfter)
            _BeforeOrAfterCopy = beforeOrAfterCopy
        End Sub
    End Class
End Namespace
