' Template section listing string-trimming items for one side of a copy step, chosen at
' construction as before or after the copy. Items sit in a plain list rather than a keyed
' dictionary, so duplicates and order are kept as added through Items. The section is always valid
' and is empty only when the list has no items.
Imports System.Xml.Serialization

Namespace TemplateSection

    Public NotInheritable Class TrimStringCellValues
        Inherits TemplateSectionBase


        Private m_BeforeOrAfterCopy As BeforeOrAfter


        Public ReadOnly Property BeforeOrAfterCopy As BeforeOrAfter
            Get
                Return m_BeforeOrAfterCopy
            End Get
        End Property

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

        Private m_Items As New List(Of TemplateItem.TrimStringCellValues)

        Public ReadOnly Property Items As List(Of TemplateItem.TrimStringCellValues)
            Get
                Return m_Items
            End Get
        End Property

        Public Overrides ReadOnly Property ItemsAsBase As IEnumerable(Of TemplateItem.TemplateItemBase)
            Get
                ' Wraps the live list rather than copying it, so items added later show through
                ' this view.
                Return m_Items.AsReadOnly
            End Get
        End Property

        Public Overrides ReadOnly Property SectionType As TemplateSections
            Get
                ' Any value other than Before, including an unnamed enum value, maps to the
                ' after-copy section type.
                Select Case BeforeOrAfterCopy
                    Case BeforeOrAfter.Before
                        Return TemplateSections.TrimStringCellValues_BeforeCopy
                    Case Else
                        Return TemplateSections.TrimStringCellValues_AfterCopy
                End Select
            End Get
        End Property


        ''' <summary>
        ''' The side is fixed here and has no setter, so a section for the other side needs a new
        ''' instance.
        ''' </summary>
        Public Sub New(beforeOrAfterCopy As BeforeOrAfter)
            m_BeforeOrAfterCopy = beforeOrAfterCopy
        End Sub
    End Class

End Namespace
