' Builds model-hierarchy semantic classifications for IFC2x3 and records them in the model's cube.
' Keys come from looked-up format strings, and the item is upper-cased. The private helper
' attaches an existing classification to the table found by an entity identity key.
Imports Belritro.simplebim.Developer.Core.Application


Namespace simplebim.Developer.Core.Libraries.IFC2x3
#Region " Identities "
    Partial Public Class Classifications

        'PATTERN PART I
#Region " Model Hierarchy Classification Utility functions "

        Private Shared Sub AddClassificationToTable(charStyle As String, semanticClassification As DataCube.Identification.SemanticClassification, model As DataCube.DataModel.Model)
            ' The table is found through the entity identity key derived from charStyle. The
            ' classification is then appended to that table's own list.
            Dim table = model.Tables(Identities.GetEntityIdentityKey(charStyle))
            table.Classifications.Add(semanticClassification)
        End Sub
#End Region

        'PATTERN PART II
#Region " Model Hierarchy Classification Functions "
        Public Shared Function GetModelHierarchyRootKey() As String
            Return Resources2.StringLookup.GetString(47770)
        End Function

        Public Shared Function GetModelHierarchyKey(item As String) As String
            ' Upper-casing makes "wall" and "Wall" give the same key. A null item throws a
            ' NullReferenceException here.
            Return String.Format(Resources2.StringLookup.GetString(47796), item.ToUpper)
        End Function

        Public Shared Function GetModelHierarchyClassification(ByRef model As DataCube.DataModel.Model, item As String, description As String, parentClassification As DataCube.Identification.SemanticClassification) As DataCube.Identification.SemanticClassification
            ' The key is upper-cased, but the item passed alongside it keeps its original casing.
            ' The parent argument places the new entry under an existing classification. The model
            ' is never reassigned, despite being passed ByRef.
            Dim modelHierarchyClassification As DataCube.Identification.SemanticClassification = model.Cube.Classifications.Add(GetModelHierarchyKey(item), item, description, Identities.GetIAIIdenitificationSource(model), parentClassification)
            Return modelHierarchyClassification
        End Function
#End Region

    End Class
#End Region
End Namespace
