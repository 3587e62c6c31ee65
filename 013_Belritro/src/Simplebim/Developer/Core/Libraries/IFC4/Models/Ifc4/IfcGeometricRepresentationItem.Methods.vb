Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

''' <summary>
''' This abstract base only has protected constructors, so it is reached only through subclasses
''' such as IfcGeometricSet.
''' </summary>
Public MustInherit Class IfcGeometricRepresentationItem
    Inherits IfcRepresentationItem

#Region "Constructors"

    Protected Sub New(row As DataModel.Row)
        MyBase.New(row)
    End Sub

    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub

#End Region

End Class
End Namespace
