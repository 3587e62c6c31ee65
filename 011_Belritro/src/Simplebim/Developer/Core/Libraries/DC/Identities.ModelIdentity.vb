' Adds two shared helpers to the partial Identities class: one checks whether an identity's source
' key matches the resource-defined key, the other looks up a key through a model's cube.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Belritro.Simplebim.Developer.Core.Libraries.DC

    Partial Public Class Identities

        Public Shared Function IsBelritroIdentity(item As SemanticIdentity) As Boolean
            ' CType throws when Source is not an IdentificationGroupBase, so only identities with
            ' such a source can be tested.
            Return CType(item.Source, IdentificationGroupBase).SourceKey = My.Resources.Identities_IdentificationSourceGuid
        End Function

        ''' <summary>Returns a semantic identity by the specified key and model.</summary>
        Public Shared Function GetIdentity(key As String, model As DataModel.Model) As SemanticIdentity
            ' Forwards to the cube-based overload, so both overloads resolve keys the same way.
            Return GetIdentity(key, model.Cube)
        End Function

    End Class

End Namespace
