' Part 011: Classifications.vb calls GetBelritroIdenitificationSource unqualified (78 calls), a member
' that stands in Identities.2.vb; these hand on to it. GetClassificationKey: called by part 017
' (IFCFlatLayer.4.vb:61/200).
Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace Belritro.Simplebim.Developer.Core.Libraries.DC

Partial Public Class Classifications

    Private Shared Function GetBelritroIdenitificationSource(model As DataModel.Model) As Identification.IdentificationSource
        Return Identities.GetBelritroIdenitificationSource(model)
    End Function

    Private Shared Function GetBelritroIdenitificationSource(cube As Cube) As Identification.IdentificationSource
        Return Identities.GetBelritroIdenitificationSource(cube)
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
