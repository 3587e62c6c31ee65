''' <summary>
''' Template config
''' </summary>
Public Class ConfigTemplate

#Region "Actions"

    ''' <summary>
    ''' Like the other action properties below, this is an auto-property with no initializer, so it
    ''' holds its type's default value until a caller assigns one.
    ''' </summary>
    Public Property CubeMetadataAction As TemplateItemAction

    Public Property ModelMetadataAction As TemplateItemAction

    Public Property ModelViewMetadataAction As TemplateItemAction

    Public Property IdentityMetadataAction As TemplateItemAction

    Public Property ClassificationMetadataAction As TemplateItemAction

    Public Property GroupMetadataAction As TemplateItemAction

    ''' <summary>
    ''' Each action property is set on its own, and nothing in this class ties one property's value
    ''' to another's.
    ''' </summary>
    Public Property GroupCategoryAction As TemplateItemAction

    Public Property GroupAction As TemplateItemAction

#End Region

End Class
