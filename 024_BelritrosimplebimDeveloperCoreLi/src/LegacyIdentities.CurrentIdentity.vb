Imports Belritro.simplebim.Developer.Core.DataCube

Partial Public Class LegacyIdentities

    ''' <summary>
    ''' Vrací aktuálni SemanticIdentity na základě Source Key
    ''' </summary>
    Public Shared Function GetCurrentGenericIdentity(identity As Identification.SemanticIdentity, model As DataModel.Model) As Identification.SemanticIdentity

        ' Only the source key drives the lookup; the identity's other fields do not affect the
        ' result.
        Return GetCurrentGenericIdentity(identity.SourceKey, model)

    End Function


End Class
