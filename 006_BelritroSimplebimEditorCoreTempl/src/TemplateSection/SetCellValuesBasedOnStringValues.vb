' Holds TemplateItem.SetCellValuesBasedOnStringValues items together with a BeforeOrAfter setting
' fixed at construction, and maps that setting to one of two section types. IsEmpty counts only
' the items, and IsValid is always True.
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem

Namespace TemplateSection
    Public NotInheritable Class SetCellValuesBasedOnStringValues
        Inherits TemplateSectionBase

        ' FIELDS
        Private _BeforeOrAfterCopy As BeforeOrAfter

        'PROPERTIES
        Public ReadOnly Property BeforeOrAfterCopy As BeforeOrAfter
            Get
                Return Me._BeforeOrAfterCopy
            End Get
        End Property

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

        Public ReadOnly Property Items As New List(Of TemplateItem.SetCellValuesBasedOnStringValues)

        Public Overrides ReadOnly Property ItemsAsBase As IEnumerable(Of TemplateItemBase)
            Get
                Return _Items.AsReadOnly
            End Get
        End Property

        Public Overrides ReadOnly Property SectionType As TemplateSections
            Get
                ' Only Before selects the BeforeCopy type. After, or any other value cast to
                ' BeforeOrAfter, falls to AfterCopy, because there is no Unknown branch.
                If Me.BeforeOrAfterCopy = BeforeOrAfter.Before Then
                    Return TemplateSections.SetCellValuesBasedOnStringValues_BeforeCopy
                Else
                    Return TemplateSections.SetCellValuesBasedOnStringValues_AfterCopy
                End If
            End Get
        End Property


        Public Sub New(beforeOrAfterCopy As BeforeOrAfter)
            _BeforeOrAfterCopy = beforeOrAfterCopy
        End Sub
    End Class
End Namespace
