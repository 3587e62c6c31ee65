' Derives model-hierarchy classification keys from item names and creates the matching
' classifications in the model's cube, parented under a given classification, and can attach a
' classification to the table of a named entity.
#Region "Imports"

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3

#End Region

Namespace Simplebim.Developer.Core.Libraries.IFC2x3

    Partial Public Class Classifications


#Region "Model Hierarchy"

#Region "Calls"

        Private Shared Sub AddClassificationToTable(entityName As String, classification As SemanticClassification, model As Model)
            ' The table is found through the entity's identity key, so entityName must map to a
            ' table already present in model.Tables.
            Dim table = model.Tables(Identities.GetEntityIdentityKey(entityName))
            table.Classifications.Add(classification)
        End Sub

#End Region

#Region "Functions"

        Public Shared Function GetModelHierarchyRootKey() As String
            Return "NV"
        End Function

        Public Shared Function GetModelHierarchyKey(item As String) As String
            ' The item is upper-cased under a fixed prefix, so "wall" becomes "RT_WALL" and items
            ' differing only by case share one key.
            Return $"RT_{ item.ToUpper}"
        End Function

        Public Shared Function GetModelHierarchyClassification(ByRef model As Model, item As String, description As String, parentClassification As SemanticClassification) As SemanticClassification
            ' The item text serves as both key source and name, and the result is whatever the
            ' cube's Add returns.
            Return model.Cube.Classifications.Add(GetModelHierarchyKey(item), item, description, Identities.GetIAIIdenitificationSource(model), parentClassification)
        End Function

#End Region

#End Region

    End Class

End Namespace
