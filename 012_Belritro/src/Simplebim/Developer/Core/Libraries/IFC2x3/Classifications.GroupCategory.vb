Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Simplebim.Developer.Core.Libraries.IFC2x3
Partial Public Class Classifications

    ''' <summary>
    ''' Adds a group category for each IFC2x3 type table the model holds (EntityKeys names ending in
    ''' "Type" that have an inheritance classification), filtered by that table, and gives back the
    ''' group category root (made by DC.Classifications.AddGroupCategoryClassification).
    ''' </summary>
    Public Shared Function AddToGroupCategoryClassification(model As Model) As ClassificationBase
        For Each field In GetType(EntityKeys).GetFields()
            Dim classification As ClassificationBase = model.Cube.Classifications(GetInheritanceHierarchyKey(field.Name))
            If field.Name.EndsWith("Type") AndAlso classification IsNot Nothing Then
                AddTableCategory(classification, model, Identities.GetEntityIdentityKey(field.Name))
            End If
        Next
        Return model.Cube.Classifications(DC.Classifications.GetGroupCategoryRootKey())
    End Function

End Class
End Namespace
