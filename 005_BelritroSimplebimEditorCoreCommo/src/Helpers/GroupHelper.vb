' Gathers the group property definitions that apply to a classification by walking its parent
' chain into a dictionary the caller supplies, keyed by identity.
Namespace Helpers

    Public Class GroupHelper

        Private Sub New()

        End Sub

        Public Shared Sub CollectGroupPropertyDefinitions(classification As Developer.Core.DataCube.Identification.ClassificationBase, model As Developer.Core.DataCube.DataModel.Model, result As Dictionary(Of Developer.Core.DataCube.Identification.IdentityBase, Developer.Core.DataCube.DataModel.RowGroupPropertyDefinition))

            Dim group As Developer.Core.DataCube.DataModel.RowGroupCategory = Nothing
            Dim def As Developer.Core.DataCube.DataModel.RowGroupPropertyDefinition

            ' Ancestors are collected first, so a nearer classification overwrites a parent's
            ' definition with the same identity. For example, if both parent and child define
            ' identity A, the child's entry is kept.
            If classification.HasParent Then
                CollectGroupPropertyDefinitions(classification.Parent, model, result)
            End If

            If model.GroupCategories.TryGetCategory(classification, group) Then
                For Each def In group.Properties
                    ' The dictionary is not cleared, so entries the caller put in are replaced as
                    ' well.
                    If Not result.ContainsKey(def.Identity) Then
                        result.Add(def.Identity, def)
                    Else
                        result(def.Identity) = def
                    End If
                Next
            End If

        End Sub

    End Class

End Namespace
