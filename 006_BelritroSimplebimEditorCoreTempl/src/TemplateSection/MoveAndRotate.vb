' Groups TemplateItem.MoveAndRotate items under one target given at construction, and derives the
' section type from that target each time SectionType is read. A section with a target but no
' items still counts as empty, and IsValid is always True.
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem

Namespace TemplateSection
    Public Class MoveAndRotate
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

        ' The target of the movement.
        Public Property Target As MoveAndRotateTarget

        Public ReadOnly Property Items As New List(Of TemplateItem.MoveAndRotate)

        Public Overrides ReadOnly Property ItemsAsBase As IEnumerable(Of TemplateItemBase)
            Get
                Return _Items.AsReadOnly()
            End Get
        End Property

        Public Overrides ReadOnly Property SectionType As TemplateSections
            Get
                ' Target is writable, so reassigning it changes the reported type. For example,
                ' Site gives MoveAndRotateSite, while any value other than Project or Site gives
                ' Unknown.
                Select Case Me.Target
                    Case MoveAndRotateTarget.Project
                        Return TemplateSections.MoveAndRotateProject
                    Case MoveAndRotateTarget.Site
                        Return TemplateSections.MoveAndRotateSite
                    Case Else
                        Return TemplateSections.Unknown
                End Select
            End Get
        End Property


        ''' <summary>
        ''' As the only constructor, this forces every caller to pick a target.
        ''' </summary>
        Public Sub New(target As MoveAndRotateTarget)
            Me.Target = target
        End Sub
    End Class
End Namespace
