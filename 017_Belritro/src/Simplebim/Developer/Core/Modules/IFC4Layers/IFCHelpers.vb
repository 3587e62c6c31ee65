' Reads and writes IFC placement and representation data held in the data model's tables, where
' each IFC entity is a table, each attribute is a column, and rows refer to one another through
' references. The Shared functions turn placement data into a 4x4 Matrix4 in three ways: from a
' single level, by following IfcLocalPlacement_PlacementRelTo, or by following a product's spatial
' containment. The storey finder uses the containment version to sort building storeys by
' elevation and give each storey a height band. The instance methods depend on fields filled by
' GetTablesAndColumnsForIFCGeometryCreation, so that method must run first on each instance.
' Reading and writing use the same matrix layout: elements 0–2 hold the X reference direction,
' 8–10 the Z axis and 12–14 the location, and the Y axis is never stored but rebuilt as the axis
' crossed with the reference direction.
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Geometry
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Functions
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues

Namespace Simplebim.Developer.Core.Modules.IFC4Layers
    ''' <summary>
    ''' Mixes two kinds of members. The Shared placement readers need no instance state. The
    ''' instance members read and add rows through cached tables and columns, and those caches stay
    ''' Nothing until GetTablesAndColumnsForIFCGeometryCreation has been called.
    ''' </summary>
    <System.Obsolete>
    Public Class IFCHelpers

        ''' <summary>
        ''' Every table and column field below is assigned only in
        ''' GetTablesAndColumnsForIFCGeometryCreation; any instance method that uses one before that
        ''' call meets a Nothing reference.
        ''' </summary>
        Private _productDefinitionShapeTable As Table
        Private _shapeRepresentationTable As Table
        Private _productDefinitionShapeRepresentationsColumn As ColumnBase
        Private _shapeRepresentationIdentifierColumn As ColumnBase
        Private _shapeRepresentationTypeColumn As ColumnBase
        Private _shapeRepresentationItemsColumn As ColumnBase
        Private _shellBasedSurfaceModelTable As Table
        Private _facetedBrepTable As Table
        Private _closedShellTable As Table
        Private _faceTable As Table
        Private _faceOuterBoundTable As Table
        Private _faceBoundTable As Table
        Private _polyLoopTable As Table
        Private _cartesianPointTable As Table
        ''' <summary>
        ''' Column handles are kept as ColumnBase so callers can pass their Key to Cells.Add and the
        ''' Helper lookups without looking the column up by name on every row.
        ''' </summary>
        Private _sbsmBoundaryColumn As ColumnBase
        Private _representationItemsColumn As ColumnBase
        Private _cartesianPointCoordinatesColumn As ColumnBase
        Private _polyLoopPolygonColumn As ColumnBase
        Private _faceOuterBoundBoundColumn As ColumnBase
        Private _faceOuterBoundOrientationColumn As ColumnBase
        Private _faceBoundBoundColumn As ColumnBase
        Private _faceBoundOrientationColumn As ColumnBase
        Private _faceBoundsColumn As ColumnBase
        Private _closedShellFacesColumn As ColumnBase
        Private _facetedBrepOuterColumn As ColumnBase
        Private _shapeRepresentationContextOfItemsColumn As ColumnBase
        ''' <summary>
        ''' Maps coordinates to the IfcCartesianPoint row already made for them, so repeated points
        ''' share one row. It is replaced by an empty dictionary on each call to
        ''' GetTablesAndColumnsForIFCGeometryCreation, so deduplication only covers points added
        ''' since that call.
        ''' </summary>
        Private _cartesianPoints As Dictionary(Of Point3DDouble, Row)

        ''' <summary>
        ''' Sorts building storeys by the Z of their containment-based placement and gives each a
        ''' band from its own elevation up to the next storey's. The list is keyed by elevation, so
        ''' two storeys at exactly the same height collapse to the first one seen. An empty input
        ''' returns an empty list before the model bounding box is ever computed.
        ''' </summary>
        <System.Obsolete>
        Public Shared Function FindBuildingStoreysAndTheirBoundaries(modelview As ModelView, buildingStoreyRows As RowCollection) As SortedList(Of Double, BuildingStoreyItem)
            Dim itemsListed As SortedList(Of Double, BuildingStoreyItem) = New SortedList(Of Double, BuildingStoreyItem)
            If buildingStoreyRows.Count = 0 Then
                Return itemsListed
            End If

            ' The name column is resolved once, from the IfcBuildingStorey table, and its key is
            ' reused for every storey row in the loop.
            Dim nameColumn As ColumnBase = modelview.Model.Tables(IfcC.IfcBuildingStorey).Columns(IfcC.Storey_Name)

            For Each buildingStoreyRow As Row In buildingStoreyRows
                Dim transformationMatrixRowlevel As Matrix4 = Nothing
                ' The full chain is multiplied out, so element 14 is the storey's absolute Z and
                ' not its offset from the building.
                transformationMatrixRowlevel = GetTransformationMatrixRecursiveBasedOnContainment(buildingStoreyRow)
                ' Element 14 is the Z of the location, in the same order the Matrix4 constructor
                ' takes its sixteen values. A storey whose elevation is already a key is skipped
                ' entirely, because SortedList.Add would throw on the duplicate.
                If Not itemsListed.ContainsKey(transformationMatrixRowlevel.Get()(14)) Then
                    Dim name As String = String.Empty
                    ' A storey with no readable name still gets an entry, labelled "-".
                    If Not buildingStoreyRow.Helper.TryGetString(nameColumn.Key, name) Then
                        name = "-"
                    End If

                    Dim buildingStorey = New BuildingStoreyItem(buildingStoreyRow, name)
                    buildingStorey.LowestPoint = transformationMatrixRowlevel.Get()(14)
                    itemsListed.Add(transformationMatrixRowlevel.Get()(14), buildingStorey)
                End If

            Next

            Dim storyItemBefore As BuildingStoreyItem = Nothing
            Dim isFirst As Boolean = True
            ' The model's overall top, ZMax, is the upper bound for the highest storey, since no
            ' storey lies above it to close its band.
            Dim modelAABB As AxisAlignedBoundingBox = ActorHelper.GetModelAABB(modelview)
            ' With one storey it is marked OnlyOne and spans from its own elevation to the model
            ' top. FirstItem and LastItem stay unset in this branch.
            If itemsListed.Count = 1 Then
                For Each storyItem As BuildingStoreyItem In itemsListed.Values
                    storyItem.OnlyOne = True
                    storyItem.HighestPoint = modelAABB.ZMax
                Next
            Else

                ' SortedList.Values runs in ascending key order, so each pass can close the band
                ' of the storey just below. For elevations 0, 3 and 6 with ZMax 9 the bands become
                ' 0–3, 3–6 and 6–9, flagged first, middle and last.
                For Each storyItem As BuildingStoreyItem In itemsListed.Values
                    If isFirst Then
                        isFirst = False
                        storyItem.FirstItem = True
                        storyItemBefore = storyItem
                    Else
                        ' The lower storey's top is set to this storey's bottom, so adjacent bands
                        ' touch with no gap or overlap.
                        storyItemBefore.HighestPoint = storyItem.LowestPoint
                        storyItemBefore = storyItem
                    End If
                Next
                ' After the loop storyItemBefore is the highest storey. Its top falls back to the
                ' model bounding box, because no later storey exists to supply it.
                storyItemBefore.HighestPoint = modelAABB.ZMax
                storyItemBefore.LastItem = True
            End If
            Return itemsListed
        End Function

        ''' <summary>
        ''' Builds the world matrix of a product by following IfcProduct_ContainedInStructure
        ''' upward, not the placement's own PlacementRelTo link. Each level reads the product's
        ''' ObjectPlacement, then its RelativePlacement, and the parent's matrix is multiplied on
        ''' the left. A row with no ObjectPlacement or no RelativePlacement yields identity and also
        ''' ends the climb, since the recursion only happens inside that branch.
        ''' </summary>
        <System.Obsolete>
        Public Shared Function GetTransformationMatrixRecursiveBasedOnContainment(parentRow As Row) As Matrix4

            Dim localPlacementRelativePlacementLocationVectorList As MeasureValueList = Nothing
            Dim localPlacementRelativePlacementAxis3DVectorList As DoubleValueList = Nothing
            Dim localPlacementRelativePlacementRefXDirectionVectorX As DoubleValueList = Nothing

            Dim relativePlacementRow As Row = Nothing
            Dim parentLocalPlacementRow As Row = Nothing

            Dim isDefault As Boolean

            Dim refXDirectionVector As Vector3

            ' Two references must both resolve, product to IfcLocalPlacement and then to
            ' IfcAxis2Placement3D; if either is missing the code drops to the identity return at
            ' the end.
            If parentRow.Helper.TryGetReferencedRow(IfcC.IfcProduct_ObjectPlacement, parentLocalPlacementRow) Then
                If parentLocalPlacementRow.Helper.TryGetReferencedRow(IfcC.IfcLocalPlacement_RelativePlacement, relativePlacementRow) Then
                    isDefault = True
                    Dim relativePlacementLocationRow As Row = Nothing
                    ' isDefault is reset before each of the three attribute reads. The value is
                    ' only taken when both the referenced row and its coordinate list exist;
                    ' otherwise the placement's optional defaults below are used.
                    If relativePlacementRow.Helper.TryGetReferencedRow(IfcC.IfcAxis2Placement3D_Location, relativePlacementLocationRow) AndAlso relativePlacementLocationRow.Helper.TryGetMeasureValueList(IfcC.IfcCartesianPoint_Coordinates, localPlacementRelativePlacementLocationVectorList) Then
                        isDefault = False
                    End If

                    ' A missing location means the origin, so the translation part of the matrix
                    ' becomes (0,0,0).
                    If isDefault Then
                        localPlacementRelativePlacementLocationVectorList = New MeasureValueList(3)
                        localPlacementRelativePlacementLocationVectorList.AddItem(0)
                        localPlacementRelativePlacementLocationVectorList.AddItem(0)
                        localPlacementRelativePlacementLocationVectorList.AddItem(0)
                    End If

                    isDefault = True
                    Dim relativePlacementAxis3DRow As Row = Nothing
                    ' The axis is the local Z direction and defaults to (0,0,1) when absent.
                    If relativePlacementRow.Helper.TryGetReferencedRow(IfcC.IfcAxis2Placement3D_Axis, relativePlacementAxis3DRow) AndAlso relativePlacementAxis3DRow.Helper.TryGetDoubleValueList(IfcC.IfcDirection_DirectionRatios, localPlacementRelativePlacementAxis3DVectorList) Then
                        isDefault = False
                    End If

                    If isDefault Then
                        localPlacementRelativePlacementAxis3DVectorList = New DoubleValueList(3)
                        localPlacementRelativePlacementAxis3DVectorList.AddItem(0)
                        localPlacementRelativePlacementAxis3DVectorList.AddItem(0)
                        localPlacementRelativePlacementAxis3DVectorList.AddItem(1)
                    End If

                    isDefault = True
                    Dim relativePlacementRefXDirectionRow As Row = Nothing
                    ' The reference direction is the local X direction and defaults to (1,0,0)
                    ' when absent.
                    If relativePlacementRow.Helper.TryGetReferencedRow(IfcC.IfcAxis2Placement3D_RefDirection, relativePlacementRefXDirectionRow) AndAlso relativePlacementRefXDirectionRow.Helper.TryGetDoubleValueList(IfcC.IfcDirection_DirectionRatios, localPlacementRelativePlacementRefXDirectionVectorX) Then
                        isDefault = False
                    End If

                    If isDefault Then
                        localPlacementRelativePlacementRefXDirectionVectorX = New DoubleValueList(3)
                        localPlacementRelativePlacementRefXDirectionVectorX.AddItem(1)
                        localPlacementRelativePlacementRefXDirectionVectorX.AddItem(0)
                        localPlacementRelativePlacementRefXDirectionVectorX.AddItem(0)
                    End If

                    ' The three ratios are used exactly as stored, with no normalisation and no
                    ' correction to make X square to Z. The matrix is orthonormal only if the
                    ' file's directions already are.
                    refXDirectionVector = New Vector3(localPlacementRelativePlacementRefXDirectionVectorX.Items(0), localPlacementRelativePlacementRefXDirectionVectorX.Items(1), localPlacementRelativePlacementRefXDirectionVectorX.Items(2))
                    Dim axis3DVector As Vector3 = New Vector3(localPlacementRelativePlacementAxis3DVectorList.Items(0), localPlacementRelativePlacementAxis3DVectorList.Items(1), localPlacementRelativePlacementAxis3DVectorList.Items(2))
                    ' Y is derived as Z cross X. With the defaults, (0,0,1) cross (1,0,0) gives
                    ' (0,1,0), so a placement holding only a location becomes a pure translation.
                    Dim refYDirectionVector As Vector3 = axis3DVector.Cross(refXDirectionVector)

                    ' The rows go X, Y, Z and then location with a trailing 1, which places the
                    ' location at elements 12–14. CreateAndAddLocalPlacement writes back from
                    ' those same positions.
                    Dim transformationLocalMatrix As Matrix4 = New Matrix4(refXDirectionVector.mX, refXDirectionVector.mY, refXDirectionVector.mZ, 0, refYDirectionVector.mX, refYDirectionVector.mY, refYDirectionVector.mZ, 0, axis3DVector.mX, axis3DVector.mY, axis3DVector.mZ, 0, localPlacementRelativePlacementLocationVectorList.Items(0).Value, localPlacementRelativePlacementLocationVectorList.Items(1).Value, localPlacementRelativePlacementLocationVectorList.Items(2).Value, 1)

                    Dim parentPlacements As RowCollection = Nothing
                    ' Only the first containing row is followed. If a product lists several
                    ' containers, the others play no part in the result.
                    If parentRow.Helper.TryGetReferencedRows(IfcC.IfcProduct_ContainedInStructure, parentPlacements) Then
                        ' With identity rotations the translations simply add up. A storey at
                        ' location (0,0,3) inside a building at (0,0,10) gives element 14 = 13.
                        Return GetTransformationMatrixRecursiveBasedOnContainment(parentPlacements.First) * transformationLocalMatrix
                    Else
                        Return transformationLocalMatrix
                    End If
                End If
            End If

            ' Identity is returned for a product with no usable placement, and also for the top of
            ' the containment chain when that row has no placement of its own.
            Return New Matrix4(1, 0, 0, 0,
                               0, 1, 0, 0,
                               0, 0, 1, 0,
                               0, 0, 0, 1)

        End Function

        ''' <summary>
        ''' Does the same as the containment version, but it starts from an IfcLocalPlacement row
        ''' and climbs through IfcLocalPlacement_PlacementRelTo. It stops at the first placement
        ''' with no parent, or at one with no RelativePlacement, which contributes identity.
        ''' </summary>
        <System.Obsolete>
        Public Shared Function GetTransformationMatrixRecursive(localPlacement As Row) As Matrix4

            Dim localPlacementRelativePlacementLocationVectorList As MeasureValueList = Nothing
            Dim localPlacementRelativePlacementAxis3DVectorList As DoubleValueList = Nothing
            Dim localPlacementRelativePlacementRefXDirectionVectorX As DoubleValueList = Nothing
            Dim relativePlacementRow As Row = Nothing
            Dim localPlacementOnRelativePlacement As Row = Nothing
            Dim transformationLocalMatrix As Matrix4 = Nothing
            Dim isDefault As Boolean
            Dim relativePlacementRefXDirectionRow As Row = Nothing

            'CHECK FOR OBJECTPLACEMENT ROW - IfcLocalPlacement
            'CAN BE ROW OF ENTITY: IfcProduct, IfcSpace, IfcStorey
            'CREATE IfcLocalPlacement Relative Placement MeasureValueLists list
            'CREATE IfcAxis2Placement3D_Axis VECTOR (3 double values)
            'CREATE IfcDirection_DirectionRatios VECTOR (3 double values)
            'CHECK FOR IfcLocalPlacement_PlacementRelTo REFERENCED ROW (PARENT PLACEMENT OBJET), IF PARENT PLACEMENT ROW IS PRESENT, ADD THE TRANSFORMATION (RECURSIVELY, UNTIL PARENT ROW EMPTY)

            If localPlacement.Helper.TryGetReferencedRow(IfcC.IfcLocalPlacement_RelativePlacement, relativePlacementRow) Then
                ' Each of the three attributes is optional, and a missing one or an unreadable
                ' list falls back to its default: origin, Z up, or X along (1,0,0).
                isDefault = True
                Dim relativePlacementLocationRow As Row = Nothing
                If relativePlacementRow.Helper.TryGetReferencedRow(IfcC.IfcAxis2Placement3D_Location, relativePlacementLocationRow) AndAlso relativePlacementLocationRow.Helper.TryGetMeasureValueList(IfcC.IfcCartesianPoint_Coordinates, localPlacementRelativePlacementLocationVectorList) Then
                    isDefault = False
                End If

                If isDefault Then
                    localPlacementRelativePlacementLocationVectorList = New MeasureValueList(3)
                    localPlacementRelativePlacementLocationVectorList.AddItem(0)
                    localPlacementRelativePlacementLocationVectorList.AddItem(0)
                    localPlacementRelativePlacementLocationVectorList.AddItem(0)
                End If

                isDefault = True
                Dim relativePlacementAxis3DRow As Row = Nothing
                If relativePlacementRow.Helper.TryGetReferencedRow(IfcC.IfcAxis2Placement3D_Axis, relativePlacementAxis3DRow) AndAlso relativePlacementAxis3DRow.Helper.TryGetDoubleValueList(IfcC.IfcDirection_DirectionRatios, localPlacementRelativePlacementAxis3DVectorList) Then
                    isDefault = False
                End If

                If isDefault Then
                    localPlacementRelativePlacementAxis3DVectorList = New DoubleValueList(3)
                    localPlacementRelativePlacementAxis3DVectorList.AddItem(0)
                    localPlacementRelativePlacementAxis3DVectorList.AddItem(0)
                    localPlacementRelativePlacementAxis3DVectorList.AddItem(1)
                End If

                isDefault = True
                relativePlacementRefXDirectionRow = Nothing
                If relativePlacementRow.Helper.TryGetReferencedRow(IfcC.IfcAxis2Placement3D_RefDirection, relativePlacementRefXDirectionRow) AndAlso relativePlacementRefXDirectionRow.Helper.TryGetDoubleValueList(IfcC.IfcDirection_DirectionRatios, localPlacementRelativePlacementRefXDirectionVectorX) Then
                    isDefault = False
                End If
                If isDefault Then
                    localPlacementRelativePlacementRefXDirectionVectorX = New DoubleValueList(3)
                    localPlacementRelativePlacementRefXDirectionVectorX.AddItem(1)
                    localPlacementRelativePlacementRefXDirectionVectorX.AddItem(0)
                    localPlacementRelativePlacementRefXDirectionVectorX.AddItem(0)
                End If

                ' The reference and axis lists must hold at least three items, because indices 0–2
                ' are read without a count check.
                Dim refXDirectionVector As Vector3 = New Vector3(localPlacementRelativePlacementRefXDirectionVectorX.Items(0), localPlacementRelativePlacementRefXDirectionVectorX.Items(1), localPlacementRelativePlacementRefXDirectionVectorX.Items(2))
                Dim axis3DVector As Vector3 = New Vector3(localPlacementRelativePlacementAxis3DVectorList.Items(0), localPlacementRelativePlacementAxis3DVectorList.Items(1), localPlacementRelativePlacementAxis3DVectorList.Items(2))
                Dim refYDirectionVector As Vector3 = axis3DVector.Cross(refXDirectionVector)
                ' Same layout as the containment version: X, Y, Z axes in rows and the location in
                ' elements 12–14.
                transformationLocalMatrix = New Matrix4(refXDirectionVector.mX, refXDirectionVector.mY, refXDirectionVector.mZ, 0, refYDirectionVector.mX, refYDirectionVector.mY, refYDirectionVector.mZ, 0, axis3DVector.mX, axis3DVector.mY, axis3DVector.mZ, 0, localPlacementRelativePlacementLocationVectorList.Items(0).Value, localPlacementRelativePlacementLocationVectorList.Items(1).Value, localPlacementRelativePlacementLocationVectorList.Items(2).Value, 1)

                ' The parent placement's world matrix goes on the left, so the local frame is
                ' expressed inside the parent's. For a parent at (10,0,0) and a child at (0,5,0),
                ' both unrotated, the result's translation is (10,5,0).
                If localPlacement.Helper.TryGetReferencedRow(IfcC.IfcLocalPlacement_PlacementRelTo, localPlacementOnRelativePlacement) Then
                    Return GetTransformationMatrixRecursive(localPlacementOnRelativePlacement) * transformationLocalMatrix
                Else
                    Return transformationLocalMatrix
                End If

            End If

            ' A placement row without a RelativePlacement gives identity; reached through
            ' recursion, it leaves the child's matrix unchanged.
            Return New Matrix4(1, 0, 0, 0,
                               0, 1, 0, 0,
                               0, 0, 1, 0,
                               0, 0, 0, 1)
        End Function


        ''' <summary>
        ''' Builds the matrix for one placement level only and ignores PlacementRelTo, so the result
        ''' is relative to whatever the placement is placed in. It is the non-recursive core shared
        ''' in copy by the two recursive functions.
        ''' </summary>
        <System.Obsolete>
        Public Shared Function GetTransformationMatrixLocal(localPlacement As Row) As Matrix4

            Dim localPlacementRelativePlacementLocationVectorList As MeasureValueList = Nothing
            Dim localPlacementRelativePlacementAxis3DVectorList As DoubleValueList = Nothing
            Dim localPlacementRelativePlacementRefXDirectionVectorX As DoubleValueList = Nothing
            Dim relativePlacementRow As Row = Nothing
            Dim isDefault As Boolean
            Dim relativePlacementLocationRow As Row = Nothing

            'CHECK FOR OBJECTPLACEMENT ROW - IfcLocalPlacement
            'CAN BE ROW OF ENTITY: IfcProduct, IfcSpace, IfcStorey
            'CREATE IfcLocalPlacement Relative Placement MeasureValueLists list
            'CREATE IfcAxis2Placement3D_Axis VECTOR (3 double values)
            'CREATE IfcDirection_DirectionRatios VECTOR (3 double values)
            If localPlacement.Helper.TryGetReferencedRow(IfcC.IfcLocalPlacement_RelativePlacement, relativePlacementRow) Then
                ' The location lookup has the same optional fallback to the origin as in the
                ' recursive functions.
                isDefault = True
                relativePlacementLocationRow = Nothing
                If relativePlacementRow.Helper.TryGetReferencedRow(IfcC.IfcAxis2Placement3D_Location, relativePlacementLocationRow) AndAlso relativePlacementLocationRow.Helper.TryGetMeasureValueList(IfcC.IfcCartesianPoint_Coordinates, localPlacementRelativePlacementLocationVectorList) Then
                    isDefault = False
                End If

                If isDefault Then
                    localPlacementRelativePlacementLocationVectorList = New MeasureValueList(3)
                    localPlacementRelativePlacementLocationVectorList.AddItem(0)
                    localPlacementRelativePlacementLocationVectorList.AddItem(0)
                    localPlacementRelativePlacementLocationVectorList.AddItem(0)
                End If

                isDefault = True
                Dim relativePlacementAxis3DRow As Row = Nothing
                If relativePlacementRow.Helper.TryGetReferencedRow(IfcC.IfcAxis2Placement3D_Axis, relativePlacementAxis3DRow) AndAlso relativePlacementAxis3DRow.Helper.TryGetDoubleValueList(IfcC.IfcDirection_DirectionRatios, localPlacementRelativePlacementAxis3DVectorList) Then
                    isDefault = False
                End If
                If isDefault Then
                    localPlacementRelativePlacementAxis3DVectorList = New DoubleValueList(3)
                    localPlacementRelativePlacementAxis3DVectorList.AddItem(0)
                    localPlacementRelativePlacementAxis3DVectorList.AddItem(0)
                    localPlacementRelativePlacementAxis3DVectorList.AddItem(1)
                End If

                isDefault = True
                Dim relativePlacementRefXDirectionRow As Row = Nothing
                If relativePlacementRow.Helper.TryGetReferencedRow(IfcC.IfcAxis2Placement3D_RefDirection, relativePlacementRefXDirectionRow) AndAlso relativePlacementRefXDirectionRow.Helper.TryGetDoubleValueList(IfcC.IfcDirection_DirectionRatios, localPlacementRelativePlacementRefXDirectionVectorX) Then
                    isDefault = False
                End If
                If isDefault Then
                    localPlacementRelativePlacementRefXDirectionVectorX = New DoubleValueList(3)
                    localPlacementRelativePlacementRefXDirectionVectorX.AddItem(1)
                    localPlacementRelativePlacementRefXDirectionVectorX.AddItem(0)
                    localPlacementRelativePlacementRefXDirectionVectorX.AddItem(0)
                End If
                ' The Y axis is again Z cross X, which is why placements written by
                ' CreateAndAddLocalPlacement can leave Y out of storage and still read back the
                ' same frame.
                Dim refXDirectionVector As Vector3 = New Vector3(localPlacementRelativePlacementRefXDirectionVectorX.Items(0), localPlacementRelativePlacementRefXDirectionVectorX.Items(1), localPlacementRelativePlacementRefXDirectionVectorX.Items(2))
                Dim axis3DVector As Vector3 = New Vector3(localPlacementRelativePlacementAxis3DVectorList.Items(0), localPlacementRelativePlacementAxis3DVectorList.Items(1), localPlacementRelativePlacementAxis3DVectorList.Items(2))
                Dim refYDirectionVector As Vector3 = axis3DVector.Cross(refXDirectionVector)
                ' The matrix is returned straight from here, so the identity below is reached only
                ' when RelativePlacement is missing.
                Return New Matrix4(refXDirectionVector.mX, refXDirectionVector.mY, refXDirectionVector.mZ, 0, refYDirectionVector.mX, refYDirectionVector.mY, refYDirectionVector.mZ, 0, axis3DVector.mX, axis3DVector.mY, axis3DVector.mZ, 0, localPlacementRelativePlacementLocationVectorList.Items(0).Value, localPlacementRelativePlacementLocationVectorList.Items(1).Value, localPlacementRelativePlacementLocationVectorList.Items(2).Value, 1)
            End If

            ' Identity is returned when the placement row has no RelativePlacement reference.
            Return New Matrix4(1, 0, 0, 0,
                               0, 1, 0, 0,
                               0, 0, 1, 0,
                               0, 0, 0, 1)
        End Function

        ''' <summary>
        ''' Caches the tables and columns of the IFC geometry entities on this instance and starts
        ''' an empty point cache. It must be called before any instance method that adds rows or
        ''' reads representation context, and called again after switching to a different model.
        ''' </summary>
        <System.Obsolete>
        Public Sub GetTablesAndColumnsForIFCGeometryCreation(modelview As ModelView)
            Dim ifcModel As Model
            Dim shapeRepresentationTable As Table

            ifcModel = modelview.Model
            shapeRepresentationTable = Nothing

            ' The point cache is replaced rather than cleared, so rows cached for an earlier model
            ' are not reused.
            _cartesianPoints = New Dictionary(Of Point3DDouble, Row)()
            ' The IfcShapeRepresentation table is fetched twice, once into the local and once into
            ' the field; both point to the same table, so the items column below comes from the
            ' same source either way.
            shapeRepresentationTable = modelview.Model.Tables.Item(IfcC.IfcShapeRepresentation)
            _productDefinitionShapeTable = ifcModel.Tables.Item(IfcC.IfcProductDefinitionShape)
            _shapeRepresentationTable = ifcModel.Tables.Item(IfcC.IfcShapeRepresentation)
            _shellBasedSurfaceModelTable = modelview.Model.Tables.Item(IfcC.IfcShellBasedSurfaceModel)
            _facetedBrepTable = ifcModel.Tables.Item(IfcC.IfcFacetedBrep)
            _closedShellTable = ifcModel.Tables.Item(IfcC.IfcClosedShell)
            _faceTable = ifcModel.Tables.Item(IfcC.IfcFace)
            _faceOuterBoundTable = ifcModel.Tables.Item(IfcC.IfcFaceOuterBound)
            _faceBoundTable = ifcModel.Tables.Item(IfcC.IfcFaceBound)
            _polyLoopTable = ifcModel.Tables.Item(IfcC.IfcPolyLoop)
            _cartesianPointTable = ifcModel.Tables.Item(IfcC.IfcCartesianPoint)

            _representationItemsColumn = shapeRepresentationTable.Columns(IfcC.IfcRepresentation_Items)
            _sbsmBoundaryColumn = _shellBasedSurfaceModelTable.Columns(IfcC.IfcShellBasedSurfaceModel_SbsmBoundary)
            _facetedBrepOuterColumn = _facetedBrepTable.Columns(IfcC.IfcManifoldSolidBrep_Outer)
            _closedShellFacesColumn = _closedShellTable.Columns(IfcC.IfcConnectedFaceSet_CfsFaces)
            _faceBoundsColumn = _faceTable.Columns(IfcC.IfcFace_Bounds)
            _faceOuterBoundBoundColumn = _faceOuterBoundTable.Columns(IfcC.IfcFaceBound_Bound)
            _faceOuterBoundOrientationColumn = _faceOuterBoundTable.Columns(IfcC.IfcFaceBound_Orientation)
            _faceBoundBoundColumn = _faceBoundTable.Columns(IfcC.IfcFaceBound_Bound)
            _faceBoundOrientationColumn = _faceBoundTable.Columns(IfcC.IfcFaceBound_Orientation)
            _polyLoopPolygonColumn = _polyLoopTable.Columns(IfcC.IfcPolyLoop_Polygon)
            _cartesianPointCoordinatesColumn = _cartesianPointTable.Columns(IfcC.IfcCartesianPoint_Coordinates)

            ' These representation columns are the ones ReplaceBodyWithNewShapeRepresentation and
            ' TryGetContextOfItemRow depend on.
            _productDefinitionShapeRepresentationsColumn = _productDefinitionShapeTable.Columns(IfcC.IfcProductDefinitionShape_Representations)
            _shapeRepresentationContextOfItemsColumn = _shapeRepresentationTable.Columns(IfcC.IfcRepresentation_ContextOfItems)
            _shapeRepresentationIdentifierColumn = _shapeRepresentationTable.Columns(IfcC.IfcRepresentation_RepresentationIdentifier)
            _shapeRepresentationTypeColumn = _shapeRepresentationTable.Columns(IfcC.IfcRepresentation_RepresentationType)
            _shapeRepresentationItemsColumn = _shapeRepresentationTable.Columns(IfcC.IfcRepresentation_Items)
        End Sub

        ''' <summary>
        ''' Gives a product a new IfcProductDefinitionShape whose first representation is
        ''' shapeRepresentationRow. When keepOtherRepresentations is set, it also carries over each
        ''' existing representation whose identifier is not BODY. The existing shape row is not
        ''' edited; the product's ProductRepresentation cell is pointed at the new row. It needs the
        ''' cached fields from GetTablesAndColumnsForIFCGeometryCreation.
        ''' </summary>
        <System.Obsolete>
        Public Sub ReplaceBodyWithNewShapeRepresentation(row As Row, keepOtherRepresentations As Boolean, shapeRepresentationRow As Row)
            Dim existingRepresentationGroup As Row = Nothing
            Dim existingRepresentationGroupItems As RowCollection
            Dim existingRepresentationGroupItem2 As Row
            Dim hasType2 As String
            Dim existingRepresentationGroupNew As Row = Nothing
            Dim existingRepresentationGroupReference As Row = Nothing
            ' A product without a representation, or whose shape lists no representations, is left
            ' untouched, and no rows are added.
            If Not row.Helper.TryGetReferencedRow(IfcC.BU_IfcProduct_ProductRepresentation, existingRepresentationGroup) Then
                Return
            End If
            existingRepresentationGroupItems = Nothing
            If Not existingRepresentationGroup.Helper.TryGetReferencedRows(IfcC.IfcProductDefinitionShape_Representations, existingRepresentationGroupItems) Then
                Return
            End If
            ' The new shape is built only when a BODY representation already exists. A product
            ' with only other representations keeps its current shape.
            For Each existingRepresentationGroupItem As Row In existingRepresentationGroupItems
                Dim hasType As String = String.Empty
                ' The comparison is case-insensitive through ToUpper, so "Body" and "body" also
                ' count as BODY.
                If existingRepresentationGroupItem.Helper.TryGetString(IfcC.IfcRepresentation_RepresentationIdentifier, hasType) AndAlso hasType.ToUpper() = "BODY" Then
                    Dim reference As ReferenceValue = Nothing
                    existingRepresentationGroupItem.Helper.TryGetReferenceValue(_shapeRepresentationContextOfItemsColumn.Key, reference)
                    ' The new shape row is added to the model before its content is known; the
                    ' representations list is attached a few lines below.
                    existingRepresentationGroupNew = _productDefinitionShapeTable.Rows.Add()
                    existingRepresentationGroupReference = shapeRepresentationRow
                    ' The new representation is added first, so it comes ahead of any kept ones in
                    ' the list.
                    Dim allRepresentations As ReferenceValueList = New ReferenceValueList()
                    allRepresentations.Add(existingRepresentationGroupReference.Reference)
                    ' The inner loop walks the same collection as the outer one. Representations
                    ' with no readable identifier string are left out, along with every BODY
                    ' entry, so the old BODY is always replaced and never kept.
                    If keepOtherRepresentations Then
                        For Each existingRepresentationGroupItem2 In existingRepresentationGroupItems
                            hasType2 = String.Empty
                            If existingRepresentationGroupItem2.Helper.TryGetString(IfcC.IfcRepresentation_RepresentationIdentifier, hasType2) AndAlso hasType2.ToUpper() <> "BODY" Then
                                allRepresentations.Add(existingRepresentationGroupItem2.Reference)
                            End If
                        Next
                    End If
                    existingRepresentationGroupNew.Cells.Add(_productDefinitionShapeRepresentationsColumn.Key, allRepresentations)
                    Dim elementProductRepresentationColumn As ColumnBase = Nothing
                    ' The column is looked up by name on the product's own table, because product
                    ' rows can come from different entity tables.
                    elementProductRepresentationColumn = row.Table.Columns(IfcC.BU_IfcProduct_ProductRepresentation)
                    ' If the product's table has no such column the new shape row is still created
                    ' but is not linked to the product.
                    If elementProductRepresentationColumn IsNot Nothing Then
                        row.Cells.Add(elementProductRepresentationColumn.Key, existingRepresentationGroupNew.Reference)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Finds the IfcGeometricRepresentationContext row of a product's BODY representation by
        ''' following ProductRepresentation, then Representations, then ContextOfItems. It returns
        ''' True with the first BODY entry that has a context. On False, contextOfItemsRow is left
        ''' as the caller passed it.
        ''' </summary>
        <System.Obsolete>
        Public Function TryGetContextOfItemRow(sourceProductRow As Row, ByRef contextOfItemsRow As Row) As Boolean
            Dim productDefinitionShapeRow As Row = Nothing
            Dim representationRow As Row
            Dim contextRow As Row

            If sourceProductRow.Helper.TryGetReferencedRow(IfcC.BU_IfcProduct_ProductRepresentation, productDefinitionShapeRow) Then
                Dim representationRows As RowCollection = Nothing
                If productDefinitionShapeRow.Helper.TryGetReferencedRows(IfcC.IfcProductDefinitionShape_Representations, representationRows) Then
                    For Each representationRow In representationRows
                        Dim hasType As String = String.Empty
                        ' The identifier check is case-insensitive, matching the one in
                        ' ReplaceBodyWithNewShapeRepresentation.
                        If representationRow.Helper.TryGetString(IfcC.IfcRepresentation_RepresentationIdentifier, hasType) AndAlso hasType.ToUpper() = "BODY" Then
                            contextRow = Nothing
                            ' The cached column key is used here, so
                            ' GetTablesAndColumnsForIFCGeometryCreation must have run first. A
                            ' BODY entry without a context does not end the search; later entries
                            ' are still checked.
                            If representationRow.Helper.TryGetReferencedRow(_shapeRepresentationContextOfItemsColumn.Key, contextRow) Then
                                contextOfItemsRow = contextRow
                                Return True
                            End If
                        End If
                    Next
                End If
            End If
            ' False covers a missing representation, a missing list, no BODY entry, or BODY
            ' entries without a context.
            Return False
        End Function

        ''' <summary>
        ''' Returns one IfcCartesianPoint row per distinct coordinate triple, so faces that share
        ''' corners reference the same point row. The list must hold at least three items, and only
        ''' the first three form the key.
        ''' </summary>
        Private Function GetOrAddCartesianPoint(coordinates As MeasureValueList) As Row
            Dim pointRow As Row
            Dim point As Point3DDouble

            ' The key is built from the measure values, so two lists with equal X, Y and Z map to
            ' the same row even though they are separate objects.
            point = New Point3DDouble(coordinates.Items(0).Value, coordinates.Items(1).Value, coordinates.Items(2).Value)
            ' A hit returns the earlier row; its stored coordinates list stays the one from the
            ' first call.
            If _cartesianPoints.ContainsKey(point) Then
                pointRow = _cartesianPoints(point)
                Return pointRow
            End If
            ' On a miss the caller's list object itself is stored in the cell, and the new row is
            ' remembered under its key.
            pointRow = _cartesianPointTable.Rows.Add()
            pointRow.Cells.Add(_cartesianPointCoordinatesColumn.Key, coordinates)
            _cartesianPoints.Add(point, pointRow)
            Return pointRow
        End Function

        ''' <summary>
        ''' Wraps a poly loop as a face's outer boundary. The orientation is always written as True,
        ''' so the loop's point order is taken as given.
        ''' </summary>
        Private Function AddFaceOuterBound(polyLoopRow As Row) As Row
            Dim faceOuterBoundRow As Row = _faceOuterBoundTable.Rows.Add()
            faceOuterBoundRow.Cells.Add(_faceOuterBoundBoundColumn.Key, polyLoopRow.Reference)
            ' True keeps the loop's winding unchanged; a face that needs the opposite side must
            ' have its points supplied in reverse.
            faceOuterBoundRow.Cells.Add(_faceOuterBoundOrientationColumn.Key, True)
            Return faceOuterBoundRow
        End Function

        ''' <summary>
        ''' Builds an IfcFaceBound, which is used for inner boundaries such as holes. It follows the
        ''' same pattern as AddFaceOuterBound, with orientation fixed to True.
        ''' </summary>
        Private Function AddFaceBound(polyLoopRow As Row) As Row
            Dim faceBoundRow As Row = _faceBoundTable.Rows.Add()
            faceBoundRow.Cells.Add(_faceBoundBoundColumn.Key, polyLoopRow.Reference)
            faceBoundRow.Cells.Add(_faceBoundOrientationColumn.Key, True)
            Return faceBoundRow
        End Function

        ''' <summary>
        ''' Stores the given list of point references as the polygon of a new IfcPolyLoop. The
        ''' references usually come from GetOrAddCartesianPoint so that shared corners share rows.
        ''' </summary>
        Private Function AddPolyLoop(points As ReferenceValueList) As Row
            Dim polyLoopRow As Row = _polyLoopTable.Rows.Add()
            polyLoopRow.Cells.Add(_polyLoopPolygonColumn.Key, points)
            Return polyLoopRow
        End Function

        ''' <summary>
        ''' Creates a face with a single boundary, meaning an outer bound and no holes.
        ''' </summary>
        Private Function AddFace(outerBoundRow As Row) As Row
            Dim bounds As ReferenceValueList = New ReferenceValueList()
            Dim faceRow As Row = _faceTable.Rows.Add()
            bounds.Add(outerBoundRow.Reference)
            faceRow.Cells.Add(_faceBoundsColumn.Key, bounds)
            Return faceRow
        End Function

        ''' <summary>
        ''' The outer bound goes into the list first, followed by the inner bounds in the order the
        ''' collection yields them. An empty collection gives the same result as AddFace.
        ''' </summary>
        Private Function AddFaceWithInnerBounds(outerBoundRow As Row, innerBoundRows As RowCollection) As Row
            Dim faceRow As Row
            Dim bounds As ReferenceValueList

            bounds = New ReferenceValueList()
            faceRow = _faceTable.Rows.Add()
            bounds.Add(outerBoundRow.Reference)
            For Each innerBoundRow As Row In innerBoundRows
                bounds.Add(innerBoundRow.Reference)
            Next
            faceRow.Cells.Add(_faceBoundsColumn.Key, bounds)
            Return faceRow
        End Function

        ''' <summary>
        ''' Adds a new owner-history chain to the model: an owner history row, a
        ''' person-and-organisation pair, and an application with its own developer organisation.
        ''' All of its cells are fixed strings except the creation time. Every call adds six new
        ''' rows and returns the owner history row for callers to reference.
        ''' </summary>
        <System.Obsolete>
        Public Function CreateSimplebimOwnerHistory(model As Model) As Row
            Dim currentTimeStamp As Integer
            Dim ownerHistoryTable As Table
            Dim personAndOrganisationTable As Table
            Dim applicationTable As Table
            Dim personTable As Table
            Dim organisationTable As Table
            Dim developerOrganisationTable As Table

            ownerHistoryTable = model.Tables.Item(IfcC.IfcOwnerHistory)

            personAndOrganisationTable = model.Tables.Item(IfcC.IfcPersonAndOrganization)

            applicationTable = model.Tables.Item(IfcC.IfcApplication)

            personTable = model.Tables.Item(IfcC.IfcPerson)

            organisationTable = model.Tables.Item(IfcC.IfcOrganisation)

            ' This is the same IfcOrganisation table as organisationTable. The two separate
            ' Rows.Add calls below give the owning organisation and the application developer
            ' distinct rows.
            developerOrganisationTable = model.Tables.Item(IfcC.IfcOrganisation)
            ' The creation date is whole seconds since 1970-01-01 UTC, stored as an Integer.
            currentTimeStamp = CInt((DateTime.UtcNow - New DateTime(1970, 1, 1, 0, 0, 0)).TotalSeconds)

            ' All rows are created before any cell is filled, so each reference written below
            ' targets a row that already exists.
            Dim addedSimplebimOwnerHistory As Row = ownerHistoryTable.Rows.Add()

            Dim addedSimplebimPersonAndOrganisation As Row = personAndOrganisationTable.Rows.Add()

            Dim addedSimplebimApplication As Row = applicationTable.Rows.Add()

            Dim addedSimplebimPerson As Row = personTable.Rows.Add()

            Dim addedSimplebimOrganisation As Row = organisationTable.Rows.Add()

            Dim addedJalroNiaeloperOrganisation As Row = developerOrganisationTable.Rows.Add()

            Dim addedRowCreatedOrOnColumn As ColumnBase = ownerHistoryTable.Columns(IfcC.IfcOwnerHistory_OwningUser)
            addedSimplebimOwnerHistory.Cells.Add(addedRowCreatedOrOnColumn.Key, addedSimplebimPersonAndOrganisation.Reference)

            addedRowCreatedOrOnColumn = ownerHistoryTable.Columns(IfcC.IfcOwnerHistory_OwningApplication)
            addedSimplebimOwnerHistory.Cells.Add(addedRowCreatedOrOnColumn.Key, addedSimplebimApplication.Reference)

            addedRowCreatedOrOnColumn = ownerHistoryTable.Columns(IfcC.IfcOwnerHistory_ChangeAction)
            ' The change action is always written as "ADDED".
            addedSimplebimOwnerHistory.Cells.Add(addedRowCreatedOrOnColumn.Key, "ADDED")

            addedRowCreatedOrOnColumn = ownerHistoryTable.Columns(IfcC.IfcOwnerHistory_CreationDate)
            ' The stored creation date is the integer timestamp, not a DateTime.
            addedSimplebimOwnerHistory.Cells.Add(addedRowCreatedOrOnColumn.Key, currentTimeStamp)

            addedRowCreatedOrOnColumn = personAndOrganisationTable.Columns(IfcC.IfcPersonAndOrganization_ThePerson)
            addedSimplebimPersonAndOrganisation.Cells.Add(addedRowCreatedOrOnColumn.Key, addedSimplebimPerson.Reference)

            addedRowCreatedOrOnColumn = personAndOrganisationTable.Columns(IfcC.IfcPersonAndOrganization_TheOrganization)
            addedSimplebimPersonAndOrganisation.Cells.Add(addedRowCreatedOrOnColumn.Key, addedSimplebimOrganisation.Reference)

            addedRowCreatedOrOnColumn = organisationTable.Columns(IfcC.IfcOrganisation_Name)
            addedSimplebimOrganisation.Cells.Add(addedRowCreatedOrOnColumn.Key, "SimplebimAppDeveloper")

            addedRowCreatedOrOnColumn = applicationTable.Columns(IfcC.IfcApplication_ApplicationDeveloper)
            addedSimplebimApplication.Cells.Add(addedRowCreatedOrOnColumn.Key, addedJalroNiaeloperOrganisation.Reference)

            ' The application's full name, version and identifier all receive the same literal.
            addedRowCreatedOrOnColumn = applicationTable.Columns(IfcC.IfcApplication_ApplicationFullName)
            addedSimplebimApplication.Cells.Add(addedRowCreatedOrOnColumn.Key, "OnSiteCreated")
            addedRowCreatedOrOnColumn = applicationTable.Columns(IfcC.IfcApplication_Version)
            addedSimplebimApplication.Cells.Add(addedRowCreatedOrOnColumn.Key, "OnSiteCreated")
            addedRowCreatedOrOnColumn = applicationTable.Columns(IfcC.IfcApplication_ApplicationIdentifier)
            addedSimplebimApplication.Cells.Add(addedRowCreatedOrOnColumn.Key, "OnSiteCreated")

            addedRowCreatedOrOnColumn = developerOrganisationTable.Columns(IfcC.IfcOrganisation_Name)
            addedJalroNiaeloperOrganisation.Cells.Add(addedRowCreatedOrOnColumn.Key, "OfficeWell")

            Return addedSimplebimOwnerHistory
        End Function

        ''' <summary>
        ''' Writes a matrix out as a new IfcLocalPlacement and sets it as the row's ObjectPlacement.
        ''' The result is relative to parentPlacement when one is given, and absolute when it is
        ''' Nothing. Elements 12–14 become the location, 8–10 the axis and 0–2 the reference
        ''' direction; the Y row is dropped because reading it back recomputes it as axis cross
        ''' reference. Every call adds five new rows with no reuse.
        ''' </summary>
        <System.Obsolete>
        Public Function CreateAndAddLocalPlacement(row As Row, parentPlacement As Row, matrix As Matrix4) As Row
            Dim cartesianPointCoordinatesColumn As ColumnBase
            Dim addedCartesianPoint As Row
            Dim directionRatiosColumn As ColumnBase
            Dim addedAxisDirection As Row
            Dim addedRefDirection As Row
            Dim addedRefDirectionVlr As DoubleValueList
            Dim addedLocalPlacement As Row

            ' Tables are resolved from row.Model, not from the cached fields, so this method works
            ' without GetTablesAndColumnsForIFCGeometryCreation having run.
            Dim cartesianPointTable As Table = row.Model.Tables.Item(IfcC.IfcCartesianPoint)
            cartesianPointCoordinatesColumn = cartesianPointTable.Columns(IfcC.IfcCartesianPoint_Coordinates)
            addedCartesianPoint = Nothing
            addedCartesianPoint = cartesianPointTable.Rows.Add()

            ' Matrix elements 12–14 are the translation in the layout the GetTransformationMatrix
            ' functions build. A matrix read back from an existing placement therefore round-trips
            ' its location here.
            Dim addedElementGlobalLocationVlr As MeasureValueList = New MeasureValueList()
            addedElementGlobalLocationVlr.AddItem(New MeasureValue(matrix.Get()(12)))
            addedElementGlobalLocationVlr.AddItem(New MeasureValue(matrix.Get()(13)))
            addedElementGlobalLocationVlr.AddItem(New MeasureValue(matrix.Get()(14)))
            addedCartesianPoint.Cells.Add(cartesianPointCoordinatesColumn.Key, addedElementGlobalLocationVlr)

            Dim directionTable As Table = row.Model.Tables.Item(IfcC.IfcDirection)
            directionRatiosColumn = directionTable.Columns(IfcC.IfcDirection_DirectionRatios)
            addedAxisDirection = Nothing
            addedAxisDirection = directionTable.Rows.Add()

            ' Elements 8–10 are the Z row, written as the placement's Axis.
            Dim addedIndividualRelativePlacementVlr As DoubleValueList = New DoubleValueList()
            addedIndividualRelativePlacementVlr.AddItem(matrix.Get()(8))
            addedIndividualRelativePlacementVlr.AddItem(matrix.Get()(9))
            addedIndividualRelativePlacementVlr.AddItem(matrix.Get()(10))
            addedAxisDirection.Cells.Add(directionRatiosColumn.Key, addedIndividualRelativePlacementVlr)

            ' Elements 0–2 are the X row, written as RefDirection. The values are copied as they
            ' are, without normalisation.
            addedRefDirection = Nothing
            addedRefDirection = directionTable.Rows.Add()
            addedRefDirectionVlr = New DoubleValueList()
            addedRefDirectionVlr.AddItem(matrix.Get()(0))
            addedRefDirectionVlr.AddItem(matrix.Get()(1))
            addedRefDirectionVlr.AddItem(matrix.Get()(2))
            addedRefDirection.Cells.Add(directionRatiosColumn.Key, addedRefDirectionVlr)

            ' The IfcAxis2Placement3D row ties the point and the two directions together and is
            ' what GetTransformationMatrixLocal later reads.
            Dim axis2Placement3DTable As Table = row.Model.Tables.Item(IfcC.IfcAxis2Placement3D)
            Dim locationColumn As ColumnBase = axis2Placement3DTable.Columns(IfcC.IfcAxis2Placement3D_Location)
            Dim axisColumn As ColumnBase = axis2Placement3DTable.Columns(IfcC.IfcAxis2Placement3D_Axis)
            Dim refDirectionColumn As ColumnBase = axis2Placement3DTable.Columns(IfcC.IfcAxis2Placement3D_RefDirection)
            Dim addedRelativePlacement As Row = Nothing
            addedRelativePlacement = axis2Placement3DTable.Rows.Add()
            addedRelativePlacement.Cells.Add(locationColumn.Key, addedCartesianPoint.Reference)
            addedRelativePlacement.Cells.Add(axisColumn.Key, addedAxisDirection.Reference)
            addedRelativePlacement.Cells.Add(refDirectionColumn.Key, addedRefDirection.Reference)

            Dim localPlacementTable As Table = row.Model.Tables.Item(IfcC.IfcLocalPlacement)
            Dim placementRelToColumn As ColumnBase = localPlacementTable.Columns(IfcC.IfcLocalPlacement_PlacementRelTo)
            Dim relativePlacementColumn As ColumnBase = localPlacementTable.Columns(IfcC.IfcLocalPlacement_RelativePlacement)
            addedLocalPlacement = Nothing
            addedLocalPlacement = localPlacementTable.Rows.Add()
            ' Without a parent, PlacementRelTo is left empty, and the
            ' GetTransformationMatrixRecursive function treats the placement as the top of its
            ' chain.
            If parentPlacement IsNot Nothing Then
                addedLocalPlacement.Cells.Add(placementRelToColumn.Key, parentPlacement.Reference)
            End If
            addedLocalPlacement.Cells.Add(relativePlacementColumn.Key, addedRelativePlacement.Reference)

            ' The ObjectPlacement column is taken from the row's own table, since product rows can
            ' live in different entity tables.
            Dim elementObjectPlacementColumn As ColumnBase = row.Table.Columns(IfcC.IfcProduct_ObjectPlacement)
            row.Cells.Add(elementObjectPlacementColumn.Key, addedLocalPlacement.Reference)

            Return addedLocalPlacement
        End Function

        ''' <summary>
        ''' Rebuilds the relative placement of an existing IfcLocalPlacement from a matrix, using
        ''' the same element layout as CreateAndAddLocalPlacement. PlacementRelTo is left as it was,
        ''' so the matrix must be relative to that parent.
        ''' </summary>
        <System.Obsolete>
        Public Function ReplaceRelativePlacementForLocalPlacement(localPlacement As Row, matrix As Matrix4) As Row
            ' A Nothing placement adds no rows and returns Nothing; otherwise the same row is
            ' returned.
            If localPlacement IsNot Nothing Then
                Dim detectedSpacemodelIfcCartesianPoints As Table = localPlacement.Model.Tables.Item(IfcC.IfcCartesianPoint)

                Dim cartesianPointCoordinatesColumn As ColumnBase = detectedSpacemodelIfcCartesianPoints.Columns(IfcC.IfcCartesianPoint_Coordinates)

                Dim addedIfcAxis2Placement3DLocation As Row = Nothing
                addedIfcAxis2Placement3DLocation = detectedSpacemodelIfcCartesianPoints.Rows.Add()

                Dim addedIfcAxis2Placement3DLocationVector As MeasureValueList = New MeasureValueList()

                addedIfcAxis2Placement3DLocationVector.AddItem(New MeasureValue(matrix.Get()(12)))
                addedIfcAxis2Placement3DLocationVector.AddItem(New MeasureValue(matrix.Get()(13)))
                addedIfcAxis2Placement3DLocationVector.AddItem(New MeasureValue(matrix.Get()(14)))

                addedIfcAxis2Placement3DLocation.Cells.Add(cartesianPointCoordinatesColumn.Key, addedIfcAxis2Placement3DLocationVector)

                Dim detectedSpacemodelIfcDirections As Table = localPlacement.Model.Tables.Item(IfcC.IfcDirection)
                Dim detectedSpacemodelIfcLocalPlacementRelativePlacementDirection As ColumnBase = detectedSpacemodelIfcDirections.Columns(IfcC.IfcDirection_DirectionRatios)

                Dim addedRelativePlacementAxis As Row = Nothing
                addedRelativePlacementAxis = detectedSpacemodelIfcDirections.Rows.Add()
                ' Elements 8–10 are written as the axis and elements 0–2 below as the reference
                ' direction; Y is not stored.
                Dim addedDirectionAxisVector As DoubleValueList = New DoubleValueList()
                addedDirectionAxisVector.AddItem(matrix.Get()(8))
                addedDirectionAxisVector.AddItem(matrix.Get()(9))
                addedDirectionAxisVector.AddItem(matrix.Get()(10))
                addedRelativePlacementAxis.Cells.Add(detectedSpacemodelIfcLocalPlacementRelativePlacementDirection.Key, addedDirectionAxisVector)

                Dim addedRelativePlacementRefDirection As Row = Nothing
                addedRelativePlacementRefDirection = detectedSpacemodelIfcDirections.Rows.Add()
                Dim addedDirectionRefDirectionVector As DoubleValueList = New DoubleValueList()
                addedDirectionRefDirectionVector.AddItem(matrix.Get()(0))
                addedDirectionRefDirectionVector.AddItem(matrix.Get()(1))
                addedDirectionRefDirectionVector.AddItem(matrix.Get()(2))
                addedRelativePlacementRefDirection.Cells.Add(detectedSpacemodelIfcLocalPlacementRelativePlacementDirection.Key, addedDirectionRefDirectionVector)

                ' Four new rows are created on every call: one point, two directions and one axis
                ' placement.
                Dim detectedSpacemodelIfcAxis2Placement3Ds As Table = localPlacement.Model.Tables.Item(IfcC.IfcAxis2Placement3D)
                Dim locationColumn As ColumnBase = detectedSpacemodelIfcAxis2Placement3Ds.Columns(IfcC.IfcAxis2Placement3D_Location)
                Dim axisColumn As ColumnBase = detectedSpacemodelIfcAxis2Placement3Ds.Columns(IfcC.IfcAxis2Placement3D_Axis)
                Dim refDirectionColumn As ColumnBase = detectedSpacemodelIfcAxis2Placement3Ds.Columns(IfcC.IfcAxis2Placement3D_RefDirection)
                Dim addedIfcLocalPlacementRelativePlacement As Row = Nothing
                addedIfcLocalPlacementRelativePlacement = detectedSpacemodelIfcAxis2Placement3Ds.Rows.Add()
                addedIfcLocalPlacementRelativePlacement.Cells.Add(locationColumn.Key, addedIfcAxis2Placement3DLocation.Reference)
                addedIfcLocalPlacementRelativePlacement.Cells.Add(axisColumn.Key, addedRelativePlacementAxis.Reference)
                addedIfcLocalPlacementRelativePlacement.Cells.Add(refDirectionColumn.Key, addedRelativePlacementRefDirection.Reference)

                ' Pointing RelativePlacement at the new IfcAxis2Placement3D row is the only change
                ' made to the existing placement row.
                Dim relativePlacementColumn As ColumnBase = localPlacement.Model.Tables.Item(IfcC.IfcLocalPlacement).Columns(IfcC.IfcLocalPlacement_RelativePlacement)
                localPlacement.Cells.Add(relativePlacementColumn.Key, addedIfcLocalPlacementRelativePlacement.Reference)
                Return localPlacement
            End If
            ' Callers get Nothing back only when they passed Nothing in.
            Return Nothing
        End Function
    End Class
End Namespace
