' Part 011: Classifications.vb calls GetBelritroIdenitificationSource unqualified (78 calls), a member
' that stands in Identities.2.vb; these hand on to it.
Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace Belritro.Simplebim.Developer.Core.Libraries.DC

Partial Public Class Classifications

    Private Shared Function GetBelritroIdenitificationSource(model As DataModel.Model) As Identification.IdentificationSource
        Return Identities.GetBelritroIdenitificationSource(model)
    End Function

    Private Shared Function GetBelritroIdenitificationSource(cube As Cube) As Identification.IdentificationSource
        Return Identities.GetBelritroIdenitificationSource(cube)
    End Function

End Class

End Namespace
