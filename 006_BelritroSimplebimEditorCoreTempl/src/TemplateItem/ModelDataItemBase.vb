Imports Belritro.Simplebim.Editor.Core.Template.TemplateSection

Namespace TemplateItem

    '-- Base class for data item if non atomic and ref. resolution.
    Public MustInherit Class ModelDataItemBase

        Inherits ModelItemBase

        ''' <summary>
        ''' Protected constructor, so only derived data item classes such as MoveAndRotate create
        ''' instances.
        ''' </summary>
        Protected Sub New()

        End Sub


    End Class

End Namespace
