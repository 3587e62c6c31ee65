Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Simplebim.Developer.Core.Libraries.IFC4

    Partial Public Class Classifications

        ''' <summary>
        ''' The inheritance-hierarchy classification of the named class in the cube (the upgrade
        ''' layer reads IfcObject and IfcRoot, Identities the schema classes), or Nothing when the
        ''' cube holds none under that key.
        ''' </summary>
        Public Shared Function GetClassification(name As String, cube As Cube) As ClassificationBase
            Dim key As String = GetInheritanceHierarchyKey(name)
            If cube.Classifications.Contains(key) Then Return cube.Classifications(key)
            Return Nothing
        End Function

    End Class

End Namespace
