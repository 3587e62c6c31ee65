Namespace Simplebim.Developer.Core.Libraries.IFC2x3

    Partial Public Class Identities

        ''' <summary>
        ''' The description GetEntityIdentity gives an entity identity: the entity name, with its
        ''' category when one is given.
        ''' </summary>
        Private Shared Function GetTypeLocalIdentifier(ByVal entityName As String, ByVal category As String) As String
            If String.IsNullOrEmpty(category) Then Return String.Format(IFC2x3_ENTITYTYPEDESCRIPTION, entityName)
            Return String.Format(IFC2x3_ENTITYTYPEDESCRIPTION_WITH_CATEGORY, entityName, category)
        End Function

    End Class

End Namespace
