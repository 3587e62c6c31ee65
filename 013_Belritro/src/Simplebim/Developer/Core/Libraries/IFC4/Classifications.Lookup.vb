Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Simplebim.Developer.Core.Libraries.IFC4

    Partial Public Class Classifications

        ' Classification keys the IFC2x3 cube upgrade (CubeLayerUpgradeIfc2x3ToIfc4.vb) hands to the
        ' DC library's GetClassification: the columns given IFC4 express names join the DC library's
        ' IFC4 schema classification, and the two entities are read under their inheritance keys.
        Public Const Express As String = DC.Classifications.KEY_IFC4_SCHEMA
        Public Const IfcPropertyEnumeration As String = "IFC#class.IFCPROPERTYENUMERATION"
        Public Const IfcElementQuantity As String = "IFC#class.IFCELEMENTQUANTITY"

        ''' <summary>
        ''' The inheritance-hierarchy classification of the named class in the cube (the upgrade
        ''' layer reads IfcObject and IfcRoot, Identities the schema classes), found or added (as
        ''' EntityIdentities.GetIdentity does): every caller adds or tests the classification it gets.
        ''' </summary>
        Public Shared Function GetClassification(name As String, cube As Cube) As ClassificationBase
            Dim key As String = GetInheritanceHierarchyKey(name)
            If cube.Classifications.Contains(key) Then Return cube.Classifications(key)
            Return cube.Classifications.Add(key, name, $"IFC#class.{name}", DC.Identities.GetBsiIdentificationSource(cube))
        End Function

    End Class

End Namespace
