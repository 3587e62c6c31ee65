Imports System.Reflection
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Libraries.IFC2x3

Namespace Global.App.Startup

Partial Friend Class Bootstrapper

    ''' <summary>
    ''' Maps every IFC2x3 entity name to the given table type. The names are those of EntityKeys,
    ''' whose keys are "IFC2X3:" followed by the member's own name.
    ''' </summary>
    Friend Shared Function CreateNameMap(ByVal defaultTableType As TableType) As Dictionary(Of String, TableType)
        Dim result As New Dictionary(Of String, TableType)
        For Each field As FieldInfo In GetType(EntityKeys).GetFields(BindingFlags.Public Or BindingFlags.Static)
            If field.IsLiteral Then result.Add(field.Name, defaultTableType)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Adds the table of one IFC2x3 entity to the model, under the entity's identity.
    ''' </summary>
    Friend Shared Function CreateTable(ByVal entityName As String, ByVal model As Model, ByVal tableType As TableType) As Table
        If model Is Nothing Then Return Nothing
        Dim identity As SemanticIdentity = Identities.GetEntityIdentity(entityName, String.Empty, "IFC2X3", model)
        Return model.Tables.Add(identity, tableType)
    End Function

End Class

End Namespace
