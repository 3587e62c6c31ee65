Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    ' Table and attribute keys the wrappers of this namespace read as Class.TableCode,
    ' Class.DefaultTableName, Class.PropDefX and Class.Properties.X, written from those
    ' wrappers: the entity key and the entity attribute keys of the IFC identities.

    Partial Public Class IfcPixelTexture
        ''' <summary>
        ''' Each table key is the schema prefix IFC2X3 and the entity name, joined by a colon. Each
        ''' attribute key adds a dot and the attribute name to that same string, so renaming an
        ''' entity means changing every key of its class together.
        ''' </summary>
        Public Const DefaultTableName As String = "IFC2X3:IfcPixelTexture"
        Public Const PropDefColourComponents As String = "IFC2X3:IfcPixelTexture.ColourComponents"
        Public Const PropDefHeight As String = "IFC2X3:IfcPixelTexture.Height"
        Public Const PropDefWidth As String = "IFC2X3:IfcPixelTexture.Width"
    End Class

    Partial Public Class IfcPlacement
        ''' <summary>
        ''' IfcPlacement declares an attribute key but no DefaultTableName in this block, so
        ''' Location is keyed by the IfcPlacement name without a matching table key here.
        ''' </summary>
        Public Const PropDefLocation As String = "IFC2X3:IfcPlacement.Location"
    End Class

    Partial Public Class IfcPlanarBox
        Public Const DefaultTableName As String = "IFC2X3:IfcPlanarBox"
        Public Const PropDefPlacement As String = "IFC2X3:IfcPlanarBox.Placement"
    End Class

    Partial Public Class IfcPlanarExtent
        ''' <summary>
        ''' IfcPlanarExtent, IfcPlane and IfcPlate carry only a table key in this block, with no
        ''' attribute keys.
        ''' </summary>
        Public Const DefaultTableName As String = "IFC2X3:IfcPlanarExtent"
    End Class

    Partial Public Class IfcPlane
        Public Const DefaultTableName As String = "IFC2X3:IfcPlane"
    End Class

    Partial Public Class IfcPlate
        Public Const DefaultTableName As String = "IFC2X3:IfcPlate"
    End Class

    Partial Public Class IfcPlateType
        Public Const DefaultTableName As String = "IFC2X3:IfcPlateType"
        Public Const PropDefPredefinedType As String = "IFC2X3:IfcPlateType.PredefinedType"
    End Class

    Partial Public Class IfcPointOnCurve
        Public Const DefaultTableName As String = "IFC2X3:IfcPointOnCurve"
        Public Const PropDefBasisCurve As String = "IFC2X3:IfcPointOnCurve.BasisCurve"
        Public Const PropDefPointParameter As String = "IFC2X3:IfcPointOnCurve.PointParameter"
    End Class

    Partial Public Class IfcPointOnSurface
        Public Const DefaultTableName As String = "IFC2X3:IfcPointOnSurface"
        Public Const PropDefBasisSurface As String = "IFC2X3:IfcPointOnSurface.BasisSurface"
        ''' <summary>
        ''' The U and V parameters are separate attribute keys that differ only in their final
        ''' letter, so a typo here silently points at the other parameter.
        ''' </summary>
        Public Const PropDefPointParameterU As String = "IFC2X3:IfcPointOnSurface.PointParameterU"
        Public Const PropDefPointParameterV As String = "IFC2X3:IfcPointOnSurface.PointParameterV"
    End Class

    Partial Public Class IfcPolyLoop
        Public Const DefaultTableName As String = "IFC2X3:IfcPolyLoop"
        Public Const PropDefPolygon As String = "IFC2X3:IfcPolyLoop.Polygon"
    End Class

    Partial Public Class IfcPolygonalBoundedHalfSpace
        Public Const DefaultTableName As String = "IFC2X3:IfcPolygonalBoundedHalfSpace"
        ''' <summary>
        ''' Both keys of this class share the IfcPolygonalBoundedHalfSpace prefix. The table-name
        ''' part must match DefaultTableName exactly.
        ''' </summary>
        Public Const PropDefPolygonalBoundary As String = "IFC2X3:IfcPolygonalBoundedHalfSpace.PolygonalBoundary"
        Public Const PropDefPosition As String = "IFC2X3:IfcPolygonalBoundedHalfSpace.Position"
    End Class

    Partial Public Class IfcPolyline
        Public Const DefaultTableName As String = "IFC2X3:IfcPolyline"
        ''' <summary>
        ''' Like Polygon on IfcPolyLoop, Points is a single attribute key. The constant does not
        ''' tell whether the stored value is one reference or a list.
        ''' </summary>
        Public Const PropDefPoints As String = "IFC2X3:IfcPolyline.Points"
    End Class

End Namespace
