Option Explicit On
Option Strict On

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3


    ''' <summary>
    ''' IfcTopologicalRepresentationItem
    ''' </summary>
    Public MustInherit Class IfcTopologicalRepresentationItem
        Inherits IfcRepresentationItem

        ''' <summary>
        ''' Standard constructor for bound DataModel-Rows.
        ''' </summary>
        Protected Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Constructor for the derived classes
        ''' to prevent multiple constructors with one parameter.
        ''' </summary>
        Protected Sub New(ByVal dummy As Boolean)
            ' Unlike IfcTextureCoordinate, this passes the flag on to IfcRepresentationItem, so
            ' the chain keeps using its Boolean overload.
            MyBase.New(dummy)
        End Sub


    End Class


End Namespace
