' Attaches a classification to one entity table of a model, finding the table by the identity key
' derived from an IFC2x3 entity name.
Imports Belritro.Simplebim.Developer.Core

Namespace Simplebim.Developer.Core.Libraries.IFC4
Partial Public Class Ifc2x3Merge

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Shared Sub AddClassificationToEntityTable(ByVal entityName As [String], ByVal classification As DataCube.Identification.ClassificationBase, ByVal model As DataCube.DataModel.Model)
        ' Appends without checking for an existing equal classification.
        model.Tables(Libraries.IFC2x3.Identities.GetEntityIdentityKey(entityName)).Classifications.Add(classification)
    End Sub

End Class
End Namespace
