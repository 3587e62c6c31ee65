' Builds keys for IFC class classifications and adds each class to a cube's classifications,
' linked to its parent and to a buildingSMART identification source.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Libraries.IFC4


    Partial Public Class Classifications


        Public Shared Function GetInheritanceHierarchyRootKey() As String

            Return "IFC#class.{0}"

        End Function

        Public Shared Function GetInheritanceHierarchyKey(entityName As String) As String

            ' The entity name is uppercased, so "IfcWall" gives "IFC#class.IFCWALL"; the key
            ' therefore ignores case.
            Return String.Format("IFC#class.{0}", entityName.ToUpper())

        End Function

        Friend Shared Function AddClass(cube As Cube, entityName As String, schemaPart As String, parent As ClassificationBase) As ClassificationBase

            ' The code keeps the entity's original case while the key is uppercased, and the
            ' identifier lowercases both the schema part and the entity name.
            Return cube.Classifications.Add(GetInheritanceHierarchyKey(entityName), entityName, $"IFC#class.{entityName}", DC.Identities.GetBsiIdentificationSource(cube), $"https://identifier.buildingsmart.org/uri/buildingsmart/ifc/4.3/class/{schemaPart.ToLower()}/{entityName.ToLower()}", parent)

        End Function

    End Class

End Namespace
