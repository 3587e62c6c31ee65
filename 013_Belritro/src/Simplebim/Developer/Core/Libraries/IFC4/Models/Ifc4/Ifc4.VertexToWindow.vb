#Region "Imports"
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Math.Geometry
Imports Belritro.Simplebim.Developer.Core.Application
#End Region

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
#Region "IfcVertexLoop"
    ''' <summary>
    ''' &lt;EXPRESS&gt;
    ''' ''' IfcVertexLoop: This vertex loop is defined by a single vertex point.
    ''' #### Definition from IAI:
    ''' This entity defines a vertex loop by which a face bound 
    ''' can be defined to form a point.
    ''' The use of face bound is restricted to the outer 
    ''' boundary with a vertex loop. An edge loop may not be used 
    ''' as the outer bound of a face bound with a vertex loop.
    ''' </summary>
    Public Class IfcVertexLoop
        Inherits IfcLoop
#Region "Constructors"
        ''' <summary>
        ''' Wraps an existing row. No table lookup is done on this path.
        ''' </summary>
        Public Sub New(ByVal row As Row)
            MyBase.New(row)

        End Sub
        ''' <summary>
        ''' Builds a wrapper bound to the IfcVertexLoop table of the given model. The model must
        ''' contain that table, because it is read through the Tables indexer by name.
        ''' </summary>
        Public Sub New(ByVal model As Model)
            ' Passing True selects the base constructor overload that takes a Boolean. Binding to
            ' a table is then done on the next lines, by this class itself.
            MyBase.New(True)

            ' The table is looked up by this class's own entity name, so the wrapper is bound to
            ' IfcVertexLoop and not to the table of its base IfcLoop.
            Dim table As Table = model.Tables(SchemaInfo.TableName.IfcVertexLoop)
            SetTable(table, False)

        End Sub
#End Region

        '''<summary>
        ''' Data type: IfcVertex (414258)
        ''' Inverse attributes:
        ''' Reference path from IfcVertexLoop to IfcProject
        ''' IfcVertexLoop -> IfcFaceOuterBound.Bound[1:1] = IfcFaceBound.Row[1:1] -> IfcFace.Bounds[1:?] = IfcFaceBound.Face[1:1] -> IfcConnectedFaceSet.CfsFaces[1:?] = IfcFace.Row[1:?] -> IfcClosedShell.CfsFaces[1:?] = IfcConnectedFaceSet.Row[1:?] -> IfcFacetedBrep.Outer[1:1] = IfcClosedShell.Row[1:1] -> IfcShapeRepresentation.Items[1:?] = IfcFacetedBrep.Row[1:?] -> IfcProductRepresentation.Representations[1:?] = IfcShapeRepresentation.Row[1:?] -> IfcProductDefinitionShape.Representation[0:1] = IfcProductRepresentation.Row[1:?] -> IfcRelDeclares.RelatingDefinition[1:1] = IfcProductDefinitionShape.Row[1:?] -> IfcRelAggregates.RelatingObject[1:1] = IfcRelDeclares.Row[1:?] -> IfcProject.IsDecomposedBy[0:?] = IfcRelAggregates.Row[0:?]
        ''' </summary>
        Public Property LoopVertex() As IfcVertex
            Get
                ' The reference is stored as a row. Factory.GetWrapper turns it back into a typed
                ' object, and an unset reference gives Nothing here.
                Dim wrapper As Ifc4Base = Factory.GetWrapper(GetReferencedRow(SchemaInfo.IFC4SchemaInfo.Attributes.IfcVertexLoop.LoopVertex))
                ' The type test keeps a row of an unexpected entity from raising
                ' InvalidCastException at DirectCast. Such a row reads as Nothing, the same as an
                ' unset reference.
                If wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcVertex Then
                    Return DirectCast(wrapper, IfcVertex)
                End If
                Return Nothing
            End Get
            Set(ByVal value As IfcVertex)
                ' The value must not be Nothing, because its Row is read directly. Only the row is
                ' stored, not the wrapper object.
                SetReferencedRow(SchemaInfo.IFC4SchemaInfo.Attributes.IfcVertexLoop.LoopVertex, value.Row)
            End Set
        End Property
    End Class
#End Region

#Region "IfcVertexPoint"
    ''' <summary>
    ''' &lt;EXPRESS&gt;
    ''' ''' IfcVertexPoint: A vertex represented by a point.
    ''' #### Definition from IAI:
    ''' The IfcVertexPoint defines a vertex per its relationship to a
    ''' point. It is possible that the IfcVertexPoint is related to a
    ''' second point, the VertexGeometry, as part of the definition
    ''' of an IfcTopologicalRepresentationItem. In this case the
    ''' VertexPoint defines the start or end of an edge (vertex). As
    ''' such the edge is drawn between its bounds, VertexPoint and
    ''' VertexGeometry..
    ''' </summary>
    Public Class IfcVertexPoint
        Inherits IfcVertex
#Region "Constructors"
        Public Sub New(ByVal row As Row)
            MyBase.New(row)

        End Sub
        ''' <summary>
        ''' Same construction pattern as IfcVertexLoop, bound to the IfcVertexPoint table.
        ''' </summary>
        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            Dim table As Table = model.Tables(SchemaInfo.TableName.IfcVertexPoint)
            SetTable(table, False)

        End Sub
#End Region

        '''<summary>
        ''' Data type: IfcPoint (132028)
        ''' Inverse attributes:
        ''' Reference path from IfcVertexPoint to IfcProject
        ''' IfcVertexPoint -> IfcEdge.EdgeStart[0:1] = IfcVertex.Row[0:?] -> IfcEdgeLoop.EdgeList[1:?] = IfcOrientedEdge.EdgeElement[1:1] -> IfcOrientedEdge.Row[1:?] = IfcEdgeLoop.EdgeList[1:?] -> IfcFaceOuterBound.Bound[1:1] = IfcLoop.Row[1:?] -> IfcFace.Bounds[1:?] = IfcFaceBound.Face[1:1] -> IfcConnectedFaceSet.CfsFaces[1:?] = IfcFace.Row[1:?] -> IfcClosedShell.CfsFaces[1:?] = IfcConnectedFaceSet.Row[1:?] -> IfcFacetedBrep.Outer[1:1] = IfcClosedShell.Row[1:1] -> IfcShapeRepresentation.Items[1:?] = IfcFacetedBrep.Row[1:?] -> IfcProductRepresentation.Representations[1:?] = IfcShapeRepresentation.Row[1:?] -> IfcProductDefinitionShape.Representation[0:1] = IfcProductRepresentation.Row[1:?] -> IfcRelDeclares.RelatingDefinition[1:1] = IfcProductDefinitionShape.Row[1:?] -> IfcRelAggregates.RelatingObject[1:1] = IfcRelDeclares.Row[1:?] -> IfcProject.IsDecomposedBy[0:?] = IfcRelAggregates.Row[0:?]
        ''' </summary>
        Public Property VertexGeometry() As IfcPoint
            Get
                ' Any wrapper that derives from IfcPoint passes the type test below, so subtypes
                ' of IfcPoint are returned as they are.
                Dim wrapper As Ifc4Base = Factory.GetWrapper(GetReferencedRow(SchemaInfo.IFC4SchemaInfo.Attributes.IfcVertexPoint.VertexGeometry))
                ' A referenced row that is not an IfcPoint reads as Nothing instead of failing the
                ' cast.
                If wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcPoint Then
                    Return DirectCast(wrapper, IfcPoint)
                End If
                Return Nothing
            End Get
            Set(ByVal value As IfcPoint)
                ' The value must not be Nothing, because its Row is dereferenced before the store.
                SetReferencedRow(SchemaInfo.IFC4SchemaInfo.Attributes.IfcVertexPoint.VertexGeometry, value.Row)
            End Set
        End Property
    End Class
#End Region

#Region "IfcVibrationIsolator"
    ''' <summary>
    ''' &lt;EXPRESS&gt;
    ''' ''' IfcVibrationIsolator: An element designed to restrict the transmission of
    '''vibration selectively, while maintaining the ability to resist static loads.
    ''' #### Definition from IAI:
    ''' The `IfcVibrationIsolator` serves to restrict the transmission of vibration, but still maintain the ability to carry static loads. 
    ''' </summary>
    Public Class IfcVibrationIsolator
        Inherits IfcElementComponent
#Region "Constructors"
        Public Sub New(ByVal row As Row)
            MyBase.New(row)

        End Sub
        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            Dim table As Table = model.Tables(SchemaInfo.TableName.IfcVibrationIsolator)
            SetTable(table, False)

        End Sub
#End Region

        '''<summary>
        ''' Data type: IfcVibrationIsolatorTypeEnum (89064)
        ''' This enumeration defines all such types provided that are explicitly enumerated. The enumeration shall include the reserved word, USERDEFINED, to enable the declaration of types not provided by the enumeration. 
        ''' </summary>
        Public Property PredefinedType() As String
            Get
                ' The enumeration is exposed as a plain string. No check against the enumerated
                ' values is made in this getter.
                Return GetStringValue(SchemaInfo.IFC4SchemaInfo.Attributes.IfcVibrationIsolator.PredefinedType)
            End Get
            Set(ByVal value As String)
                ' Any string is passed through as given. USERDEFINED or other values are not
                ' checked here.
                SetStringValueIfChanged(SchemaInfo.IFC4SchemaInfo.Attributes.IfcVibrationIsolator.PredefinedType, value)
            End Set
        End Property
    End Class
#End Region

#Region "IfcVibrationIsolatorType"
    ''' <summary>
    ''' &lt;EXPRESS&gt;
    ''' ''' IfcVibrationIsolatorType:
    ''' </summary>
    Public Class IfcVibrationIsolatorType
        Inherits IfcElementComponentType
#Region "Constructors"
        Public Sub New(ByVal row As Row)
            MyBase.New(row)

        End Sub
        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            Dim table As Table = model.Tables(SchemaInfo.TableName.IfcVibrationIsolatorType)
            SetTable(table, False)

        End Sub
#End Region

        '''<summary>
        ''' Data type: IfcVibrationIsolatorTypeEnum (89064)
        ''' This enumeration defines all such types provided that are explicitly enumerated. The enumeration shall include the reserved word, USERDEFINED, to enable the declaration of types not provided by the enumeration. 
        ''' </summary>
        Public Property PredefinedType() As String
            Get
                Return GetStringValue(SchemaInfo.IFC4SchemaInfo.Attributes.IfcVibrationIsolatorType.PredefinedType)
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged(SchemaInfo.IFC4SchemaInfo.Attributes.IfcVibrationIsolatorType.PredefinedType, value)
            End Set
        End Property
    End Class
#End Region

#Region "IfcVirtualElement"
    ''' <summary>
    ''' &lt;EXPRESS&gt;
    ''' ''' IfcVirtualElement: An geometrically and materially immaterial
    '''delimiter of spaces that may be introduced for imposing zoning
    '''constraints.
    ''' #### Definition from IAI:
    ''' A virtual element is an element that has no physical 
    ''' representation and which was created to impose
    ''' constraints that usually relate to the semantics of the
    ''' design. For example, virtual elements may be inserted to
    ''' force one space to be separate from another in order to meet
    ''' planning or fire safety constraints.
    ''' Because a virtual element is present in order to impose
    ''' constraints, the ObjectPlacement of the virtual element
    ''' shall be used to define how the virtual element should
    ''' impose a constraint against the enclosing spaces.
    ''' In order to ensure a virtual element cannot take up space,
    ''' the volume of the representation of that element shall be
    ''' zero. It is also possible for the representation to be null,
    ''' however in this case the ObjectPlacement shall need to be
    ''' set at the point where the boundary representation (the
    ''' 'curve') should represent the IfcVirtualElement. The actual
    ''' 'curve' of the boundary or constraint may then be derived
    ''' from the element and its host elements or space in which it
    ''' is used.
    ''' </summary>
    Public Class IfcVirtualElement
        Inherits IfcElement
#Region "Constructors"
        Public Sub New(ByVal row As Row)
            MyBase.New(row)

        End Sub
        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            Dim table As Table = model.Tables(SchemaInfo.TableName.IfcVirtualElement)
            SetTable(table, False)

        End Sub
#End Region

    End Class
#End Region

#Region "IfcVirtualGridIntersection"
    ''' <summary>
    ''' &lt;EXPRESS&gt;
    ''' ''' IfcVirtualGridIntersection: Abstract virtual arrangement of grid
    '''axis, related to maximum of two curves to document the virtual
    '''location of their intersection.
    ''' #### Definition from IAI:
    ''' Grid intersections usually appear in pairs in orthogonal
    ''' direction to define a grid point. This grid point is used to
    ''' position columns etc. In case of non-parallel grid axis, two
    ''' axis define one grid intersection.
    ''' It is not required that two axis of any direction define one
    ''' virtual grid intersection. It might also happen that only one
    ''' grid axis is used to position an element.
    ''' The virtual grid intersection shall specify the common
    ''' intersection point between exactly two grid lines, and hence
    ''' may have two or one IntersectingAxes.
    ''' </summary>
    Public Class IfcVirtualGridIntersection
        Inherits Ifc4Base
#Region "Constructors"
        ''' <summary>
        ''' Wraps an existing row. No table lookup is done on this path.
        ''' </summary>
        Public Sub New(ByVal row As Row)
            MyBase.New(row)

        End Sub
        Public Sub New(ByVal model As Model)
            ' This class derives straight from Ifc4Base and calls its parameterless constructor,
            ' instead of the Boolean overload used by the other classes in this file.
            MyBase.New()

            ' Bound to the IfcVirtualGridIntersection table of the given model, looked up by name.
            Dim table As Table = model.Tables(SchemaInfo.TableName.IfcVirtualGridIntersection)
            SetTable(table, False)

        End Sub
#End Region

        '''<summary>
        ''' Data type: IfcGridAxis (42488)
        ''' Use of naming convention: Grid axis that intersects in virtual location.
        ''' Capacity: [2:2]
        ''' This is a list of exactly 2 elements of that type.
        ''' Inverse attributes:
        ''' Reference path from IfcVirtualGridIntersection to IfcProject
        ''' IfcVirtualGridIntersection -> IfcGridAxis.HasIntersections[0:?] = IfcVirtualGridIntersection.Row[2:2] -> IfcGrid.UAxes[2:?] = IfcGridAxis.Row[1:?] -> IfcRelContainedInSpatialStructure.RelatingStructure[1:1] = IfcGrid.Row[1:?] -> IfcSpace.ContainsElements[0:?] = IfcRelContainedInSpatialStructure.Row[0:?] -> IfcRelAggregates.RelatingObject[1:1] = IfcSpace.Row[0:?] -> IfcProject.IsDecomposedBy[0:?] = IfcRelAggregates.Row[0:?]
        ''' </summary>
        Public Property IntersectingAxes() As List(Of IfcGridAxis)
            Get
                ' A new list is built on every read. Adding to or removing from it does not change
                ' the stored references; assign it back through the setter for that.
                Dim result As New List(Of IfcGridAxis)
                ' Each stored reference is a row. They are wrapped one by one below, in the order
                ' the list returns them.
                Dim rowList As List(Of Row) = GetReferencedRowList(SchemaInfo.IFC4SchemaInfo.Attributes.IfcVirtualGridIntersection.IntersectingAxes)
                ' When the list is Nothing or empty, the loop is skipped and an empty list is
                ' returned, never Nothing.
                If rowList IsNot Nothing AndAlso rowList.Count > 0 Then
                    For Each referencedRow As Row In rowList
                        Dim wrapper As Ifc4Base = Factory.GetWrapper(referencedRow)
                        ' Rows that do not wrap as IfcGridAxis are left out. The result can
                        ' therefore hold fewer items than are stored; for example, two stored rows
                        ' with one foreign entity give a list of one.
                        If wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcGridAxis Then
                            result.Add(DirectCast(wrapper, IfcGridAxis))
                        End If
                    Next
                End If
                ' The capacity [2:2] is not enforced on reading. The count is whatever passed the
                ' type test.
                Return result
            End Get
            Set(ByVal value As List(Of IfcGridAxis))
                ' The value must not be Nothing, since it is enumerated directly. Each axis must
                ' not be Nothing either, since its Row is read.
                Dim rowList As New List(Of Row)
                ' Rows are collected in the same order as the given axes, so the first axis stays
                ' first.
                For Each axis As IfcGridAxis In value
                    rowList.Add(axis.Row)
                Next
                ' The list is written as given. Its length is not compared against [2:2] before
                ' the store.
                SetReferencedRowList(SchemaInfo.IFC4SchemaInfo.Attributes.IfcVirtualGridIntersection.IntersectingAxes, rowList)
            End Set
        End Property

        '''<summary>
        ''' Data type: IfcLengthMeasure (60976)
        ''' List of Real or Integer values with a unit applied to it.
        ''' Capacity: [2:2]
        ''' This is a list of exactly 2 elements of that type.
        ''' Inverse attributes:
        ''' Reference path from IfcVirtualGridIntersection to IfcProject
        ''' IfcVirtualGridIntersection -> IfcGridAxis.HasIntersections[0:?] = IfcVirtualGridIntersection.Row[2:2] -> IfcGrid.UAxes[2:?] = IfcGridAxis.Row[1:?] -> IfcRelContainedInSpatialStructure.RelatingStructure[1:1] = IfcGrid.Row[1:?] -> IfcSpace.ContainsElements[0:?] = IfcRelContainedInSpatialStructure.Row[0:?] -> IfcRelAggregates.RelatingObject[1:1] = IfcSpace.Row[0:?] -> IfcProject.IsDecomposedBy[0:?] = IfcRelAggregates.Row[0:?]
        ''' </summary>
        Public Property OffsetDistances() As List(Of Double)
            Get
                ' The two offsets pair with the two IntersectingAxes by position, so both lists
                ' should be kept in the same order.
                Return GetMeasureValueList(SchemaInfo.IFC4SchemaInfo.Attributes.IfcVirtualGridIntersection.OffsetDistances)
            End Get
            Set(ByVal value As List(Of Double))
                ' The list of doubles is passed on without any check of its count or values.
                SetMeasureValueList(SchemaInfo.IFC4SchemaInfo.Attributes.IfcVirtualGridIntersection.OffsetDistances, value)
            End Set
        End Property
    End Class
#End Region

#Region "IfcVoidingFeature"
    ''' <summary>
    ''' &lt;EXPRESS&gt;
    ''' ''' IfcVoidingFeature: This instantiable class and its predefined types
    '''follows the predefined type principle.
    ''' #### Definition from IAI:
    ''' An element removed by use of a Boolean difference.
    ''' </summary>
    Public Class IfcVoidingFeature
        Inherits IfcFeatureElementSubtraction
#Region "Constructors"
        Public Sub New(ByVal row As Row)
            MyBase.New(row)

        End Sub
        Public Sub New(ByVal model As Model)
            ' Same construction pattern as IfcVertexLoop, bound to the IfcVoidingFeature table.
            MyBase.New(True)

            Dim table As Table = model.Tables(SchemaInfo.TableName.IfcVoidingFeature)
            SetTable(table, False)

        End Sub
#End Region

        '''<summary>
        ''' Data type: IfcVoidingFeatureTypeEnum (89388)
        ''' This enumeration defines all such types provided that are explicitly enumerated. The enumeration shall include the reserved word, USERDEFINED, to enable the declaration of types not provided by the enumeration. 
        ''' </summary>
        Public Property PredefinedType() As String
            Get
                Return GetStringValue(SchemaInfo.IFC4SchemaInfo.Attributes.IfcVoidingFeature.PredefinedType)
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged(SchemaInfo.IFC4SchemaInfo.Attributes.IfcVoidingFeature.PredefinedType, value)
            End Set
        End Property
    End Class
#End Region

#Region "IfcWall"
    ''' <summary>
    ''' &lt;EXPRESS&gt;
    ''' ''' IfcWall: A wall is a vertical construction that bounds spaces vertically and laterally.
    ''' #### Definition from IAI:
    ''' A wall is a vertical construction that bounds spaces
    ''' vertically and laterally. Typically a wall is a part of a vertical
    ''' system that assumes load-bearing functions.
    ''' The attributes of IfcWall have to be interpreted as follows:
    ''' * Name: The name of the wall under which it is known by
    ''' those who commissioned the facility.
    ''' * Description: A text string that describes the wall.
    ''' * ObjectType: The formal name to be used typically for
    ''' wall formal schedules. IfcLabel. In the absence of a
    ''' commonly accepted schedule name in some country or
    ''' region, the ObjectType assumes the name of the predefined
    ''' type.
    ''' * PredefinedType: See also Type definitions. For each 
    ''' entity inheriting from IfcWall there is a predefined type
    ''' included which defines the category of the wall.
    ''' * Tag: Tag (or label) for the particular occurrence of the
    ''' element within the project.
    ''' Decomposition:
    ''' A wall may be composed of multiple layers. Each of these
    ''' layers can be modeled as an element decomposed from this
    ''' wall (using the IfcRelAggregates or the IfcRelNests
    ''' relationship) with the related element being the IfcWall and
    ''' the decomposed elements being the layers which build the
    ''' wall.
    ''' Groups:
    ''' A wall may be an element of a spatial zone, it may be an
    ''' element of any type of group.
    ''' Quantities:
    ''' The following base quantities may be associated with walls:
    ''' * IfcQuantityLength, e.g. Wall length, or Wall width
    ''' * IfcQuantityArea, e.g. Wall area, Inner surface area,
    ''' Outer surface area
    ''' * IfcQuantityVolume, e.g. Wall volume
    ''' Attribute set:
    ''' The IfcProperty will be assigned to the common
    ''' Pset_WallCommon (standard), introducing dedicated
    ''' attributes for a wall. This property set will be provided in
    ''' addition to a vendor specific property set. The IfcProperty
    ''' can be assigned as well as IfcPropertyBoundedValue,
    ''' IfcPropertySingleValue,
    ''' IfcPropertyEnumeratedValue,
    ''' IfcPropertyTableValue as well as IfcPropertyReferenceValue.
    ''' Material and Profiles
    ''' The main material usage of a wall is either IfcMaterial,
    ''' IfcMaterialLayerUsage or IfcMaterialLayerSetUsage. A
    ''' prismatic wall (thickness constant over height) shall allow
    ''' for the assignment of IfcMaterialProfileSetUsage.
    ''' Placement:
    ''' Related Objects Placement: relative placement provided in
    ''' relation to the spatial structure element container. A wall
    ''' belongs to, through the relative placement, and is located
    ''' inside the space.
    ''' Representation and Geometry:
    ''' The wall is represented by the following representation
    ''' items, being part of IfcProductRepresentation related to the
    ''' wall:
    ''' 1. Body (SweptSolid) using IfcCsgSolid or
    ''' IfcExtrudedAreaSolid. This uses a closed profile orthogonally
    ''' extruded. It is based on a list of bounding elements.
    ''' 2. Body (Surface3D, Surface2D, Curve3D) using
    ''' IfcShellBasedSurfaceModel with an open or closed shell
    ''' model or IfcSurfaceCurveSweptAreaSolid with a swept
    ''' directrix curve.
    ''' 3. Axis (Curve2D, Curve3D) using an IfcIndexedPolyCurve for a curve model with or without an
    ''' arc. This uses the explicit geometrical representation.
    ''' 4. FootPrint (Curve2D, Curve3D) using the
    ''' IfcGeometricCurveSet for a curve model with or without an
    ''' arc – in this case a horizontal cut through the wall
    ''' representation in New Application Reference Model is
    ''' required to generate this kind of representation.
    ''' 5. Profile (SweptSolid) using an
    ''' IfcExtrudedAreaSolid with the profile being related to
    ''' open contour shape representation of the cross section.
    ''' 6. Reference (SweptSolid) using
    ''' IfcExtrudedAreaSolid with the profile being related to a
    ''' closed profile of the footprint of the element.
    ''' 7. Clearance (SweptSolid) using
    ''' IfcExtrudedAreaSolid with the profile being related to
    ''' open contour shape representation of the cross section.
    ''' Both the items 5 and 6 do define top, bottom and side
    ''' faces and are applicable for both planar and non-planar walls
    ''' (vertical arc).
    ''' Connectivity:
    ''' Element rotation relationships: A wall connects to a
    ''' neighboring wall by IfcRelConnectsPathElement.
    ''' Relationships:
    ''' HasOpening: A wall is separated by openings from other
    ''' construction.
    ''' HasStructuralMember: A wall may be linked to a structural
    ''' curve member. A curve member is a conceptual element.
    ''' </summary>
    Public Class IfcWall
        Inherits IfcBuildingElement
#Region "Constructors"
        ''' <summary>
        ''' Wraps an existing row, whatever derived wall entity it belongs to.
        ''' </summary>
        Public Sub New(ByVal row As Row)
            MyBase.New(row)

        End Sub
        ''' <summary>
        ''' IfcWallElementedCase and IfcWallStandardCase call MyBase.New(True) from their model
        ''' constructors and land here. IfcWall's own table lookup in New(Model) is therefore
        ''' skipped, and only the derived class's table is bound. The flag is only forwarded to the
        ''' base.
        ''' </summary>
        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)

        End Sub
        ''' <summary>
        ''' Builds a plain IfcWall bound to the IfcWall table. Derived wall cases do not pass
        ''' through this constructor.
        ''' </summary>
        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            ' Looked up by name in the given model's tables, so the model must contain the IfcWall
            ' table.
            Dim table As Table = model.Tables(SchemaInfo.TableName.IfcWall)
            SetTable(table, False)

        End Sub
#End Region

        '''<summary>
        ''' Data type: IfcWallTypeEnum (88676)
        ''' This enumeration defines all such types provided that are explicitly enumerated. The enumeration shall include the reserved word, USERDEFINED, to enable the declaration of types not provided by the enumeration. 
        ''' </summary>
        Public Property PredefinedType() As String
            Get
                Return GetStringValue(SchemaInfo.IFC4SchemaInfo.Attributes.IfcWall.PredefinedType)
            End Get
            Set(ByVal value As String)
                ' Any string is passed through as given, with no check against the wall type
                ' enumeration.
                SetStringValueIfChanged(SchemaInfo.IFC4SchemaInfo.Attributes.IfcWall.PredefinedType, value)
            End Set
        End Property
    End Class
#End Region

#Region "IfcWallElementedCase"
    ''' <summary>
    ''' &lt;EXPRESS&gt;
    ''' ''' IfcWallElementedCase
    ''' #### Definition from IAI:
    ''' This entity follows the same definition as entity IfcWall, and is defined for consistency reason only. Currently IfcWall without decomposition is mapped to IfcWallStandardCase, but wall cases are 
    ''' available as IfcWallElementedCase. The 
    ''' decomposition of an IfcWallElementedCase is using the IfcRelAggregates relationship, the 
    ''' decomposition of an IfcWallStandardCase is 
    ''' using the IfcRelNests relationship. All attributes 
    ''' are inherited from IfcWall.
    ''' </summary>
    Public Class IfcWallElementedCase
        Inherits IfcWall
#Region "Constructors"
        ''' <summary>
        ''' Wraps an existing row. No table lookup is done on this path.
        ''' </summary>
        Public Sub New(ByVal row As Row)
            MyBase.New(row)

        End Sub
        Public Sub New(ByVal model As Model)
            ' This reaches IfcWall's protected Boolean constructor, not IfcWall.New(Model). The
            ' wrapper is bound to the IfcWallElementedCase table only.
            MyBase.New(True)

            ' The table is chosen by this class's own entity name, so elemented cases stay in
            ' their own table apart from IfcWall rows.
            Dim table As Table = model.Tables(SchemaInfo.TableName.IfcWallElementedCase)
            SetTable(table, False)

        End Sub
#End Region

    End Class
#End Region

#Region "IfcWallStandardCase"
    ''' <summary>
    ''' &lt;EXPRESS&gt;
    ''' ''' IfcWallStandardCase
    ''' #### Definition from IAI:
    ''' This entity follows the same definition as entity IfcWall. The use of this case occurs whenever the 
    ''' geometric representation of the wall is defined 
    ''' by its standard case. All attributes are inherited from IfcWall. The standard case implies the following:
    ''' * That the wall has no openings - HasOpening has no
    ''' inverse relationship - the entity IfcOpeningElement is
    ''' required in this case to represent openings
    ''' * That the wall has no decomposition (the decomposed elements are inverse related to the attribute Declares – here IfcRelDeclares represents the relationship,
    ''' necessary to define to which part of the construction the
    ''' particular decomposed element belongs). Decomposed
    ''' elements can occur whenever different layers of the wall
    ''' construction are defined or are provided. In the area of
    ''' ventilation, building services etc. decomposition into multiple
    ''' levels may occur. Decomposition is represented by
    ''' IfcRelAggregates.
    ''' * That the geometric representation for IfcWallStandardCase
    ''' can be taken either from the wall body or from the wall
    ''' axis, or from the wall profile. If the IfcWall inverse attributes
    ''' HasOpening, Decomposes, HasStructuralMember and
    ''' FillsVoids are used then a geometric representation
    ''' cannot be given as the IfcWallStandard case so in this
    ''' case one of the IfcWallElementedCase should be used.
    ''' Property Sets for Material:
    ''' The property set Pset_WallCommon as defined with
    ''' IfcWall is semantically different to the Pset_MaterialCommon
    ''' if used with IfcMaterialLayerSet or
    ''' IfcMaterialLayerList. For these materials the property set
    ''' may come with the Qto_WallQuantities as well.
    ''' </summary>
    Public Class IfcWallStandardCase
        Inherits IfcWall
#Region "Constructors"
        Public Sub New(ByVal row As Row)
            ' Wraps an existing row. No table lookup is done on this path.
            MyBase.New(row)

        End Sub
        Public Sub New(ByVal model As Model)
            ' As with IfcWallElementedCase, this goes through IfcWall's protected Boolean
            ' constructor, so no IfcWall table binding happens first.
            MyBase.New(True)

            ' Bound only to the IfcWallStandardCase table of the given model.
            Dim table As Table = model.Tables(SchemaInfo.TableName.IfcWallStandardCase)
            SetTable(table, False)

        End Sub
#End Region

    End Class
#End Region

#Region "IfcWallType"
    ''' <summary>
    ''' &lt;EXPRESS&gt;
    ''' ''' IfcWallType: The atomic reusable life-cycle element of a wall.
    ''' #### Definition from IAI:
    ''' A wall type A wall type shall describe the common attributes
    ''' relative for all wall types which are placed but may be
    ''' reused very often. A wall shall be seen as a life-cycle
    ''' element of a construction. In most cases a wall starts to exist
    ''' as a conceptual construction and theoretically reach the
    ''' stage of demolition, of being less of service of no longer
    ''' service. Essential to the concept of life-cycle is the maturing
    ''' of a conceptual element to reality and further to achieve the
    ''' stage of reliability as a dependable source of information.
    ''' Critical however in the lifecycle of a wall is the stage of
    ''' being constructed and put into service. This stage elevates a
    ''' wall from a conceptual construction to normative reality.
    ''' </summary>
    Public Class IfcWallType
        Inherits IfcBuildingElementType
#Region "Constructors"
        ''' <summary>
        ''' Wraps an existing row. The type object is kept in its own table, apart from the IfcWall
        ''' occurrences.
        ''' </summary>
        Public Sub New(ByVal row As Row)
            MyBase.New(row)

        End Sub
        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            ' Bound to the IfcWallType table. The enumeration used by PredefinedType below has its
            ' own data type entry, separate from the one on IfcWall.
            Dim table As Table = model.Tables(SchemaInfo.TableName.IfcWallType)
            SetTable(table, False)

        End Sub
#End Region

        '''<summary>
        ''' Data type: IfcWallTypeEnum (88746)
        ''' This enumeration defines all such types provided that are explicitly enumerated. The enumeration shall include the reserved word, USERDEFINED, to enable the declaration of types not provided by the enumeration. 
        ''' </summary>
        Public Property PredefinedType() As String
            Get
                Return GetStringValue(SchemaInfo.IFC4SchemaInfo.Attributes.IfcWallType.PredefinedType)
            End Get
            Set(ByVal value As String)
                ' The string is passed through as given. Nothing here ties it to the
                ' PredefinedType of walls that use this type.
                SetStringValueIfChanged(SchemaInfo.IFC4SchemaInfo.Attributes.IfcWallType.PredefinedType, value)
            End Set
        End Property
    End Class
#End Region

#Region "IfcWasteTerminal"
    ''' <summary>
    ''' &lt;EXPRESS&gt;
    ''' ''' IfcWasteTerminal: A terminal that represents the point at which
    '''wastewater is introduced into the sanitary sewage system.
    ''' #### Definition from IAI:
    ''' A waste terminal is a sanitary terminal, which leads to
    ''' systems for leading used domestic water or other liquid
    ''' waste.
    ''' </summary>
    Public Class IfcWasteTerminal
        Inherits IfcFlowTerminal
#Region "Constructors"
        Public Sub New(ByVal row As Row)
            MyBase.New(row)

        End Sub
        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            ' Same construction pattern as IfcVertexLoop, bound to the IfcWasteTerminal table.
            Dim table As Table = model.Tables(SchemaInfo.TableName.IfcWasteTerminal)
            SetTable(table, False)

        End Sub
#End Region

        '''<summary>
        ''' Data type: IfcWasteTerminalTypeEnum (88940)
        ''' This enumeration defines all such types provided that are explicitly enumerated. The enumeration shall include the reserved word, USERDEFINED, to enable the declaration of types not provided by the enumeration. 
        ''' </summary>
        Public Property PredefinedType() As String
            Get
                Return GetStringValue(SchemaInfo.IFC4SchemaInfo.Attributes.IfcWasteTerminal.PredefinedType)
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged(SchemaInfo.IFC4SchemaInfo.Attributes.IfcWasteTerminal.PredefinedType, value)
            End Set
        End Property
    End Class
#End Region

#Region "IfcWasteTerminalType"
    ''' <summary>
    ''' &lt;EXPRESS&gt;
    ''' ''' IfcWasteTerminalType: An occurrence designating sanitary terminals.
    ''' </summary>
    Public Class IfcWasteTerminalType
        Inherits IfcFlowTerminalType
#Region "Constructors"
        Public Sub New(ByVal row As Row)
            MyBase.New(row)

        End Sub
        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            ' Same construction pattern, bound to the IfcWasteTerminalType table.
            Dim table As Table = model.Tables(SchemaInfo.TableName.IfcWasteTerminalType)
            SetTable(table, False)

        End Sub
#End Region

        '''<summary>
        ''' Data type: IfcWasteTerminalTypeEnum (89016)
        ''' This enumeration defines all such types provided that are explicitly enumerated. The enumeration shall include the reserved word, USERDEFINED, to enable the declaration of types not provided by the enumeration. 
        ''' </summary>
        Public Property PredefinedType() As String
            Get
                Return GetStringValue(SchemaInfo.IFC4SchemaInfo.Attributes.IfcWasteTerminalType.PredefinedType)
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged(SchemaInfo.IFC4SchemaInfo.Attributes.IfcWasteTerminalType.PredefinedType, value)
            End Set
        End Property
    End Class
#End Region

#Region "IfcWindow"
    ''' <summary>
    ''' &lt;EXPRESS&gt;
    ''' ''' IfcWindow: An element that is used to close an opening in a
    '''construction for the purpose to admit light and serve as a barrier
    '''against the open-air environment.
    ''' #### Definition from IAI:
    ''' A window is generally composed of two main elements, the
    ''' pane(s), which allows passage of light, and the frame, which
    ''' holds the pane(s). This aggregation is included in this class'
    ''' definition but may be extended to allow other configurations.
    ''' A window occurrence is nested to an opening element
    ''' inserted into a wall system. Alternatively to the slot of a wall,
    ''' the element may voids a slab or roof construction.
    ''' Windows are supposed to be placed with respect to their
    ''' position in a wall. Therefore they have an entry point and a
    ''' placement direction, orthogonal usually to the wall where
    ''' they are situated. Window components (lining, panels) are
    ''' ordered with respect to their distance to this seating point.
    ''' From the entry point of the window, the frame is normally
    ''' placed first, then the heading, then the sill, the jambs and the
    ''' mullions (if any). Panels are placed in order from the entry to
    ''' the outside.
    ''' </summary>
    Public Class IfcWindow
        Inherits IfcBuildingElement
#Region "Constructors"
        ''' <summary>
        ''' Wraps an existing row. No table lookup is done on this path.
        ''' </summary>
        Public Sub New(ByVal row As Row)
            MyBase.New(row)

        End Sub
        ''' <summary>
        ''' This lets a derived class's model constructor reach the base chain without IfcWindow
        ''' binding the IfcWindow table first. The flag is only forwarded to the base.
        ''' </summary>
        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)

        End Sub
        ''' <summary>
        ''' Builds a plain IfcWindow bound to the IfcWindow table of the given model.
        ''' </summary>
        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            Dim table As Table = model.Tables(SchemaInfo.TableName.IfcWindow)
            SetTable(table, False)

        End Sub
#End Region

        '''<summary>
        ''' Data type: IfcPositiveLengthMeasure (63822)
        ''' The overall height is used as the panel height of the whole window. See also illustrations below.
        ''' </summary>
        Public Property OverallHeight() As Nullable(Of Double)
            Get
                ' The result is Nullable, so an absent measure can be read without a numeric
                ' default standing in for it.
                Return GetMeasureValue(SchemaInfo.IFC4SchemaInfo.Attributes.IfcWindow.OverallHeight)
            End Get
            Set(ByVal value As Nullable(Of Double))
                ' Nothing is passed on as it is. No check for a positive length is made here,
                ' although the data type is a positive length measure.
                SetMeasureValueIfChanged(SchemaInfo.IFC4SchemaInfo.Attributes.IfcWindow.OverallHeight, value)
            End Set
        End Property

        '''<summary>
        ''' Data type: IfcPositiveLengthMeasure (63843)
        ''' The overall width is used as the panel width of the whole window. See also illustrations below.
        ''' </summary>
        Public Property OverallWidth() As Nullable(Of Double)
            Get
                ' The result is Nullable, like OverallHeight. Width and height are stored as
                ' separate attributes and are not checked against each other.
                Return GetMeasureValue(SchemaInfo.IFC4SchemaInfo.Attributes.IfcWindow.OverallWidth)
            End Get
            Set(ByVal value As Nullable(Of Double))
                ' Nothing is passed on as it is. Zero or negative widths are not rejected in this
                ' setter.
                SetMeasureValueIfChanged(SchemaInfo.IFC4SchemaInfo.Attributes.IfcWindow.OverallWidth, value)
            End Set
        End Property

        '''<summary>
        ''' Data type: IfcWindowTypeEnum (89262)
        ''' This enumeration defines all such types provided that are explicitly enumerated. The enumeration shall include the reserved word, USERDEFINED, to enable the declaration of types not provided by the enumeration. 
        ''' </summary>
        Public Property PredefinedType() As String
            Get
                Return GetStringValue(SchemaInfo.IFC4SchemaInfo.Attributes.IfcWindow.PredefinedType)
            End Get
            Set(ByVal value As String)
                ' Any string is passed through as given, with no check against the window type
                ' enumeration.
                SetStringValueIfChanged(SchemaInfo.IFC4SchemaInfo.Attributes.IfcWindow.PredefinedType, value)
            End Set
        End Property

        '''<summary>
        ''' Data type: IfcWindowPanelOperationEnum (66093)
        ''' Distinguishes between the usage of a window with single panel, double panels or triple panels. If set as NOTDEFINED, then the Pset_WindowCommon property shall be given at instance level, assigning the
        ''' explicit number of panels.
        ''' </summary>
        Public Property PartitioningType() As String
            Get
                ' The value is read back as the stored string. It is not mapped to a panel count
                ' here.
                Return GetStringValue(SchemaInfo.IFC4SchemaInfo.Attributes.IfcWindow.PartitioningType)
            End Get
            Set(ByVal value As String)
                ' No check is made that the string is one of the enumerated values, NOTDEFINED
                ' included.
                SetStringValueIfChanged(SchemaInfo.IFC4SchemaInfo.Attributes.IfcWindow.PartitioningType, value)
            End Set
        End Property

        '''<summary>
        ''' Data type: IfcLabel (128490)
        ''' User defined label, if PredefinedType is set to USERDEFINED
        ''' </summary>
        Public Property UserDefinedPartitioningType() As String
            Get
                Return GetStringValue(SchemaInfo.IFC4SchemaInfo.Attributes.IfcWindow.UserDefinedPartitioningType)
            End Get
            Set(ByVal value As String)
                ' This is written independently of the type fields. Setting it does not change
                ' PredefinedType or PartitioningType.
                SetStringValueIfChanged(SchemaInfo.IFC4SchemaInfo.Attributes.IfcWindow.UserDefinedPartitioningType, value)
            End Set
        End Property
    End Class
#End Region

End Namespace
