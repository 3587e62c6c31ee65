' Part 011: Classifications.vb calls GetBelritroIdenitificationSource unqualified (78 calls), a member
' that stands in Identities.IdentificationSources.vb; these hand on to it. GetClassificationKey: called by part 017
' (IFCFlatLayer.Containment.vb:61/200). GetGroupCategoryClassification(cube): GetClassification's group category cases
' hold only the cube (they passed cube.DataModel, which Cube lacks, and the model was read only for its cube).
Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace Belritro.Simplebim.Developer.Core.Libraries.DC

Partial Public Class Classifications

    Private Shared Function GetBelritroIdenitificationSource(model As DataModel.Model) As Identification.IdentificationSource
        Return Identities.GetBelritroIdenitificationSource(model)
    End Function

    Private Shared Function GetBelritroIdenitificationSource(cube As Cube) As Identification.IdentificationSource
        Return Identities.GetBelritroIdenitificationSource(cube)
    End Function

    Private Shared Function GetGroupCategoryClassification(cube As Cube) As Identification.SemanticClassification
        Return cube.Classifications.Add(GetGroupCategoryRootKey, "Group Category", "Classification for group categories.", GetBelritroIdenitificationSource(cube), True)
    End Function

    ''' <summary>
    ''' The key under which GetClassification/GetClassificationIdentity store the classification
    ''' named name: they take the name as the key.
    ''' </summary>
    Public Shared Function GetClassificationKey(name As String) As String
        Return name
    End Function

End Class

End Namespace
