' Abstract base for placements that holds the Location point. It resolves the stored row reference
' into an IfcCartesianPoint wrapper through Factory.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Entity IfcPlacement
    ''' 
    '''     IfcPlacement
    '''     SUPERTYPE OF (ONEOF (IfcAxis2Placement2D
    '''             ,IfcAxis2Placement3D))
    '''     SUBTYPE OF (IfcGeometricRepresentationItem);
    '''     Location : IfcCartesianPoint;
    ''' 
    ''' </summary>
    Public MustInherit Class IfcPlacement
        Inherits IfcGeometricRepresentationItem

        Protected Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Forwards the flag upward, so subclasses creating new entities skip the row path through
        ''' every level of the hierarchy.
        ''' </summary>
        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub

        ''' <summary>
        ''' Attribute Location : IfcCartesianPoint
        ''' </summary>
        Public Property Location() As IfcCartesianPoint
            get
                 ' TryCast yields Nothing when Factory returns Nothing or when it returns a
                 ' wrapper that is not an IfcCartesianPoint.
                 Return TryCast(Factory.GetWrapper(GetReferencedRow(ModelSchema.IfcPlacementLocation)), IfcCartesianPoint)
            end get
            set(value As IfcCartesianPoint)
                ' The value must not be Nothing, because value.Row is read directly and a Nothing
                ' argument throws before the reference is changed.
                SetReferencedRow(ModelSchema.IfcPlacementLocation, value.Row)
            end set
        End Property


    End Class
End Namespace
