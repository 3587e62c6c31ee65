Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ''' <summary>
    '''A special form of a plate that is of rectangular shape, and which sides are perpendicular to its local x-y-z-space Placement ObjectPlacement. The detailed definition of this rectangle is as follows:
    ''' The EXTENT attribute (from IfcPlacement or its subtypes) gives the extent of the standard case profile. The x-component of this EXTENT attribute is the length of the plate (Figure 355, red arrow), whereas the y-component of the attribute EXTENT (EXTENT.Y) defines the width of the plate (Figure 355, green arrow).
    ''' The z-component of the attribute EXTENT (EXTENT.Z - in Figure 356, blue arrow) defines the thickness of the plate, if the item IfcPlate is of type GEOMETRYSET.
    ''' Therefore the volume of the plate is defined by the rectangle as follows:
    ''' Volume = IfcPlate.Placement.EXTENT.X * IfcPlate.Placement.EXTENT.Y * IfcPlate.Placement.EXTENT.Z
    ''' IfcPlate defined as IfcPlateStandardCase must fulfill a list of rules:
    ''' The ObjectPlacement (which is either an IfcLocalPlacement or an IfcGridPlacement) includes a RelativePlacement of type IfcAxis2Placement3D (in case of an IfcLocalPlacement) or an PlacementLocation of type IfcGridPlacement.
    ''' The Representation consists of a single IfcShapeRepresentation with representation context of ‘Body’ and a representation type of
    ''' ‘SweptSolid’ and geometric representation item of
    ''' IfcExtrudedAreaSolid,
    ''' IfcExtrudedAreaSolidTapered,
    ''' IfcRevolvedAreaSolid or IfcRevolvedAreaSolidTapered (being swept solids with a rectangular profile) only
    ''' will apply. If a geometric Representation is present, it has to follow certain rules (as specified in the Geometry Use Definitions).
    ''' In addition the use of swept solids is subject to the following rules:
    ''' The RepresentationContext of type ‘Axis’ if present is ignored (as only a rectangle is allowed).
    ''' The RepresentationContext of type ‘Body’ requires the following geometric representation item to be used:
    ''' The geometric representation item must be a valid instance of
    ''' IfcExtrudedAreaSolid,
    ''' IfcExtrudedAreaSolidTapered,
    ''' IfcRevolvedAreaSolid or IfcRevolvedAreaSolidTapered
    ''' if IfcPlate.PredefinedType = ‘GEOMETRICSET’. The material thickness is defined by the extent of the profile, where the extent of the profile and the extent of the rectangle in the bounding box that is used to describe the local placement are identical. Note that because the standard case is a rectangle, the local placement is expanded in x and y direction to the extent of the profile if the profile of the swept solid y is larger.
    ''' if IfcPlate.PredefinedType = ‘LAMINATION’ or ‘SHEET’, it must have a ProfileType = AREA and the Extent.XY of the rectangular profile must be identical to the extent of the bounding box that is used to describe the local placement. The extent of the rectangle in the bounding box that is used to describe the local placement must be identical to the extent of the profile and is measured at y-position.
    ''' The IfcMaterialLayerSetUsage is assigned to represent or define the thickness of the plate. The LayerSetDirection attribute must be set to AXIS3. If the layer set direction is set to something different the material thickness will not be represented correctly.
    ''' </summary>
    Public Class IfcPlateStandardCase
        Inherits IfcPlate


        ' --------------------------------------------------------------------------------------------------------------------------------
        ' -- Constructors --
        ' --------------------------------------------------------------------------------------------------------------------------------

#Region "Constructors"

        ''' <summary>
        ''' The constructor
        ''' </summary>
        ''' <param name="row">The table row containing the entity</param>
        Public Sub New(ByVal row As Row)
            ' Wraps an existing row as a standard-case plate; no table lookup is done.
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' The constructor
        ''' </summary>
        ''' <param name="model">A model, which is default table container</param>
        Public Sub New(ByVal model As DataCube.DataModel.Model)
            ' Chains to IfcPlate's dummy constructor, not its model constructor, so no IfcPlate
            ' table is looked up before this class binds its own.
            MyBase.New(True)

            ' Binds to the table named for the concrete type rather than the inherited IfcPlate
            ' one. The name must match the model's table under the IFC4 module.
            Dim table As Table = model.Tables("IfcPlateStandardCase")
            ' PredefinedType, inherited from IfcPlate, reads the same column name on this table.
            ' None of the rectangle, EXTENT or PredefinedType rules in the summary are checked by
            ' this class; it only reads and writes stored values.
            SetTable(table, False)
        End Sub

#End Region
    End Class
End Namespace
