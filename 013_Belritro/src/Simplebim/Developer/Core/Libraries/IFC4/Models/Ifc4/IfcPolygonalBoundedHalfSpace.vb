Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ''' <summary>
    '''Planar half space breps may be used to describe bounded solids in 3D space that are enclosed in part by a solid element of finite thickness. However those exist normally only in technical applications, such as the 3D steel drawings. To describe those a bounded half space must be used, 
    '''IfcPolygonalBoundedHalfSpace is derived from the general half space 
    '''IfcHalfSpaceSolid by just adding the trim curve (specifically as an IfcPolyline with 2 points). Other curve definitions (i.e. spline curves) are not permitted. Also it is added that this polygonal contour can open. To enthrone the 
    '''IfcPolylines the defined 
    '''IfcPolygonalBoundedHalfSpace must be used with a BaseSurface being restricted to be of type 
    '''IfcPlane. The additional window has no meaning within this entity (it is ignored).
    ''' </summary>
    Public Class IfcPolygonalBoundedHalfSpace
        Inherits IfcHalfSpaceSolid


        ' --------------------------------------------------------------------------------------------------------------------------------
        ' -- Constructors --
        ' --------------------------------------------------------------------------------------------------------------------------------

#Region "Constructors"

        ''' <summary>
        ''' The constructor
        ''' </summary>
        ''' <param name="row">The table row containing the entity</param>
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' The constructor
        ''' </summary>
        ''' <param name="model">A model, which is default table container</param>
        Public Sub New(ByVal model As DataCube.DataModel.Model)
            MyBase.New(True)

            ' Binds to the IfcPolygonalBoundedHalfSpace table under the IFC4 module; the name must
            ' match the model's table.
            Dim table As Table = model.Tables("IfcPolygonalBoundedHalfSpace")
            SetTable(table, False)
        End Sub

#End Region

        ' --------------------------------------------------------------------------------------------------------------------------------
        ' -- Attribute getters and setters --
        ' --------------------------------------------------------------------------------------------------------------------------------

#Region "Attributes"

        ''' <summary>
        '''Defines the position and orientation of the position coordinate system. 
        ''' Base Surface Trim: the right handed z-axis of the position coordinate describes the inward normal of the base surface which trims the solid. (This is opposite to the definition for IfcHalfSpaceSolid, but aligned with the definition of IfcPlane.)
        ''' </summary>
        Public Property Position() As IfcAxis2Placement3D
            Get
                 Dim result As IfcAxis2Placement3D
                 ' Returns Nothing when nothing is referenced or when the referenced row is not an
                 ' IfcAxis2Placement3D, so a placement of another kind is hidden rather than
                 ' reported.
                 Dim wrapper As Ifc4Base = Factory.GetWrapper(Me.GetReferencedRow("Position"))
                 If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcAxis2Placement3D Then
                     result = DirectCast(wrapper, IfcAxis2Placement3D)
                 Else
                     result = Nothing
                 End If
                 Return result
            End Get
            Set
                ' value must not be Nothing, because its Row is read unchecked.
                Me.SetReferencedRow("Position", value.Row)
            End Set
        End Property

        ''' <summary>
        '''Polygonal boundary defined in the bounding surface's coordinate system, defined as an IfcPolyline.
        ''' </summary>
        Public Property PolygonalBoundary() As IfcBoundedCurve
            Get
                 Dim result As IfcBoundedCurve
                 ' Typed as IfcBoundedCurve, so any bounded curve the factory returns is passed
                 ' through; the summary's polyline-only rule is not checked here. Nothing comes
                 ' back when there is no reference or the row is another type.
                 Dim wrapper As Ifc4Base = Factory.GetWrapper(Me.GetReferencedRow("PolygonalBoundary"))
                 If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcBoundedCurve Then
                     result = DirectCast(wrapper, IfcBoundedCurve)
                 Else
                     result = Nothing
                 End If
                 Return result
            End Get
            Set
                ' value must not be Nothing, because its Row is read unchecked. No curve kind or
                ' point count is checked before storing.
                Me.SetReferencedRow("PolygonalBoundary", value.Row)
            End Set
        End Property

#End Region
    End Class
End Namespace
