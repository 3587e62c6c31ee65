' Reads and edits IFC placement, storey, representation and geometric-context data that is held as
' rows and cells of a model's tables. Shared functions work directly on the rows passed in: they
' turn IfcLocalPlacement chains into 4x4 matrices, sort storeys by elevation into height bands,
' decide whether shape representations are 3D, and repair the Model and Plan contexts and their
' subcontexts. Instance methods that build new context, shape or point rows read tables and
' columns cached in fields, so GetTablesAndColumnsForIFCGeometryCreation must run on the target
' model before them. Matrices are written back into placements by splitting them into a cartesian
' point and two directions, which is the inverse of how the Get functions read them.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.Geometry
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.[Double]
Imports Belritro.Simplebim.Developer.Core.Units
Imports Belritro.Simplebim.Developer.Core.DataCube.Commands
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models

Namespace Simplebim.Developer.Core.Libraries.IFC4

    ''' <summary>
    ''' Combines stateless Shared helpers with instance members that hold the cached tables, columns
    ''' and point cache of one model at a time. Calling the initializer again with another model
    ''' view replaces all of them and starts an empty cache.
    ''' </summary>
    Public Class IfcHelper

        ''' <summary>
        ''' The tables and columns below are looked up once by
        ''' GetTablesAndColumnsForIFCGeometryCreation and stay Nothing until it runs. The instance
        ''' methods that use them assume it was called for the same model they write into.
        ''' </summary>
        Private productDefinitionShapeTable As Table
        Private shapeRepresentationTable As Table
        Private productDefinitionShapeRepresentationsColumn As ColumnBase
        Private geometricRepresentationContextTable As Table
        Private geometricRepresentationSubContextTable As Table
        Private representationSubContextTable As Table
        Private ifcProductDefinitionShapeTable As Table
        Private cartesianPointTable As Table
        Private cartesianPointCoordinatesColumn As ColumnBase
        Private ifcProductDefinitionShapeRepresentationsColumn As ColumnBase
        Private subContextContextOfItemsColumn As ColumnBase
        Private subContextIs3DColumn As ColumnBase
        Private representationSubContextContextOfItemsColumn As ColumnBase
        Private representationSubContextIs3DColumn As ColumnBase
        Private contextTypeColumn As ColumnBase
        Private contextOfItemsColumn As ColumnBase
        ''' <summary>
        ''' Maps a point, already converted into model units, to the cartesian point row created for
        ''' it, so repeated coordinates share one row. Each call to
        ''' GetTablesAndColumnsForIFCGeometryCreation replaces it with an empty dictionary, and it
        ''' grows only through GetOrCreateCartesianPoint.
        ''' </summary>
        Private cartesianPointCache As Dictionary(Of Point3DDouble, Row)

        ''' <summary>
        ''' Returns storeys keyed and ordered by elevation. Each item carries the vertical band it
        ''' covers, so callers can assign elements to storeys by height.
        ''' </summary>
        Public Shared Function FindBuildingStoreysAndTheirBoundaries(ByVal modelview As ModelView, ByVal buildingStoreyRows As RowCollection) As SortedList(Of Double, BuildingStoreyItem)
            Dim sortedList As New SortedList(Of Double, BuildingStoreyItem)()

            ' With no storeys the result is empty, and the model bounding box is never computed.
            If buildingStoreyRows.Count = 0 Then
                Return sortedList
            End If

            ' Storey names are read through the key of the BuildingStorey table's Name column, so
            ' every row is expected to come from that table.
            Dim nameColumn As ColumnBase = modelview.Model.Tables(TableName.BuildingStorey).Columns(ColumnName.Name)

            For Each buildingStoreyRow As Row In buildingStoreyRows
                Dim transformation As Matrix4 = Nothing

                ' A storey without an actor transformation has no known elevation and is left out
                ' of the result entirely.
                If Not buildingStoreyRow.Helper.TryGetTransformationOfFirstActor(transformation) Then
                    Continue For
                End If

                ' Element 14 of the flat matrix is the Z translation, the same slot
                ' CreateAndAddLocalPlacement reads as the Z coordinate. It becomes both the sort
                ' key and the storey's first lowest point.
                Dim height As Double = transformation.Get()(14)

                ' Two storeys at exactly the same elevation would collide as keys. Only the first
                ' one met is kept, and later ones are dropped without notice.
                If sortedList.ContainsKey(height) Then
                    Continue For
                End If

                Dim storeyName As String = String.Empty

                ' A missing or unreadable name becomes a dash, so every item has a label to
                ' display.
                If Not buildingStoreyRow.Helper.TryGetString(nameColumn.Key, storeyName) Then
                    storeyName = "-"
                End If

                Dim newStoreyItem As New BuildingStoreyItem(buildingStoreyRow, storeyName)
                newStoreyItem.LowestPoint = transformation.Get()(14)
                sortedList.Add(height, newStoreyItem)
            Next

            Dim previousItem As BuildingStoreyItem = Nothing
            Dim isFirst As Boolean = True
            ' The model's axis-aligned box supplies the outer limits. The lowest storey is
            ' stretched down to ZMin and the highest up to ZMax, so model geometry below the first
            ' storey or above the last still falls inside a band.
            Dim modelAabb As AxisAlignedBoundingBox = ActorHelper.GetModelAABB(modelview)

            ' A single storey covers the whole model height from ZMin to ZMax and is flagged
            ' OnlyOne instead of FirstItem or LastItem.
            If sortedList.Count = 1 Then

                For Each buildingStoreyItem As BuildingStoreyItem In sortedList.Values
                    buildingStoreyItem.OnlyOne = True
                    buildingStoreyItem.LowestPoint = modelAabb.ZMin
                    buildingStoreyItem.HighestPoint = modelAabb.ZMax
                Next
            ElseIf sortedList.Count > 1 Then

                ' SortedList values come out in ascending elevation, so each storey's top is the
                ' next storey's elevation. Example: storeys at 0, 3 and 6 with a model box from -1
                ' to 10 give the bands -1..3, 3..6 and 6..10.
                For Each buildingStoreyItem As BuildingStoreyItem In sortedList.Values

                    ' For every storey after the first, the previous band is closed at this
                    ' storey's elevation, and this storey becomes the one to close next.
                    If Not isFirst Then
                        previousItem.HighestPoint = buildingStoreyItem.LowestPoint
                        previousItem = buildingStoreyItem
                        Continue For
                    End If

                    ' The first and lowest storey keeps its key elevation, but its band starts at
                    ' the bottom of the model box.
                    isFirst = False
                    buildingStoreyItem.FirstItem = True
                    buildingStoreyItem.LowestPoint = modelAabb.ZMin
                    previousItem = buildingStoreyItem
                Next

                ' After the loop previousItem is the highest storey. Its band stays open until
                ' here and ends at the top of the model box.
                previousItem.HighestPoint = modelAabb.ZMax
                previousItem.LastItem = True
            End If

            Return sortedList
        End Function

        ''' <summary>
        ''' Builds the world matrix of a product by combining its own placement with those of the
        ''' structures it is contained in, following containment links rather than PlacementRelTo.
        ''' Returns identity when the row has no ObjectPlacement whose RelativePlacement resolves.
        ''' </summary>
        Public Shared Function GetTransformationMatrixRecursiveBasedOnContainment(ByVal parentRow As Row) As Matrix4
            Dim poMeasureValueList As MeasureValueList = Nothing
            Dim poDoubleValueList As DoubleValueList = Nothing
            Dim piDoubleValueList As DoubleValueList = Nothing
            Dim ifcAxis2Placement3D As Row = Nothing
            Dim localPlacementRow As Row = Nothing

            ' Both the object placement and its axis placement must resolve. Otherwise nothing is
            ' composed and the identity at the end is returned, which also ends the recursion when
            ' the containing structure has no placement.
            If parentRow.Helper.TryGetReferencedRow(Name.ObjectPlacement, localPlacementRow) AndAlso localPlacementRow.Helper.TryGetReferencedRow(Name.RelativePlacement, ifcAxis2Placement3D) Then
                Dim flag As Boolean = True
                Dim ifcCartesianPoint1 As Row = Nothing

                ' A missing Location, or Coordinates that cannot be read as a measure list, falls
                ' back to the origin.
                If ifcAxis2Placement3D.Helper.TryGetReferencedRow(Name.Location, ifcCartesianPoint1) AndAlso ifcCartesianPoint1.Helper.TryGetMeasureValueList(Name.Coordinates, poMeasureValueList) Then
                    flag = False
                End If

                If flag Then
                    poMeasureValueList = New MeasureValueList(3)
                    poMeasureValueList.AddItem(0.0)
                    poMeasureValueList.AddItem(0.0)
                    poMeasureValueList.AddItem(0.0)
                End If

                flag = True
                Dim ifcDirection1 As Row = Nothing

                ' A missing Axis, or unreadable direction ratios, falls back to +Z as the local Z
                ' direction.
                If ifcAxis2Placement3D.Helper.TryGetReferencedRow(Name.Axis, ifcDirection1) AndAlso ifcDirection1.Helper.TryGetDoubleValueList(Name.DirectionRatios, poDoubleValueList) Then
                    flag = False
                End If

                If flag Then
                    poDoubleValueList = New DoubleValueList(3)
                    poDoubleValueList.AddItem(0.0)
                    poDoubleValueList.AddItem(0.0)
                    poDoubleValueList.AddItem(1.0)
                End If

                flag = True
                Dim ifcDirection2 As Row = Nothing

                ' A missing RefDirection falls back to +X as the local X direction.
                If ifcAxis2Placement3D.Helper.TryGetReferencedRow(Name.RefDirection, ifcDirection2) AndAlso ifcDirection2.Helper.TryGetDoubleValueList(Name.DirectionRatios, piDoubleValueList) Then
                    flag = False
                End If

                If flag Then
                    piDoubleValueList = New DoubleValueList(3)
                    piDoubleValueList.AddItem(1.0)
                    piDoubleValueList.AddItem(0.0)
                    piDoubleValueList.AddItem(0.0)
                End If

                Dim vector3_1 As New Vector3(piDoubleValueList.Items(0), piDoubleValueList.Items(1), piDoubleValueList.Items(2))
                Dim ifcDirection3 As Vector3
                Dim vector3_2 As New Vector3(poDoubleValueList.Items(0), poDoubleValueList.Items(1), poDoubleValueList.Items(2))
                ' The local Y axis is derived as Axis × RefDirection. With the defaults, (0,0,1) ×
                ' (1,0,0) = (0,1,0), so the identity frame results.
                ifcDirection3 = vector3_2.Cross(vector3_1)
                ' The 16 values fill the matrix in four groups: the X axis, the Y axis and the Z
                ' axis, each followed by 0, then the location followed by 1. Elements 12 to 14
                ' therefore hold the translation, which the storey code and the placement writers
                ' read back.
                Dim transformationMatrix As New Matrix4(vector3_1.mX, vector3_1.mY, vector3_1.mZ, 0.0, ifcDirection3.mX, ifcDirection3.mY, ifcDirection3.mZ, 0.0, vector3_2.mX, vector3_2.mY, vector3_2.mZ, 0.0, poMeasureValueList.Items(0).Value, poMeasureValueList.Items(1).Value, poMeasureValueList.Items(2).Value, 1.0)
                ' The matrix is passed to the reference geometry for conversion to its length unit
                ' before it is combined with the container's matrix.
                parentRow.Model.ReferenceGeometry3D.ConvertTransformationToReferenceGeometryUnits(transformationMatrix, CType(parentRow.Model.ReferenceGeometry3D, ReferenceGeometryBase).LengthUnit)
                Dim relatingObjects As RowCollection = Nothing

                ' Only the first relating object is followed. Its matrix is multiplied on the
                ' left, so the local transform is applied first and the container's after it,
                ' giving a world matrix once the chain reaches a row with no placement.
                Return If(parentRow.Helper.TryGetReferencedRows(Name.ContainedInStructureToRelatingObject, relatingObjects), GetTransformationMatrixRecursiveBasedOnContainment(relatingObjects.First) * transformationMatrix, transformationMatrix)
            End If

            Return New Matrix4(1.0, 0.0, 0.0, 0.0, 0.0, 1.0, 0.0, 0.0, 0.0, 0.0, 1.0, 0.0, 0.0, 0.0, 0.0, 1.0)
        End Function

        ''' <summary>
        ''' Computes the world matrix of an IfcLocalPlacement by following PlacementRelTo up to the
        ''' root placement, composing each level's axis placement on the way.
        ''' </summary>
        Public Shared Function GetTransformationMatrixRecursive(ByVal localPlacement As Row) As Matrix4
            Dim poMeasureValueList As MeasureValueList = Nothing
            Dim poDoubleValueList As DoubleValueList = Nothing
            Dim piDoubleValueList As DoubleValueList = Nothing
            Dim ifcAxis2Placement3D As Row = Nothing
            Dim ifcLocalPlacementPlacement As Row = Nothing

            ' A placement without RelativePlacement returns identity at once, so any parent
            ' placements above it are not visited.
            If Not localPlacement.Helper.TryGetReferencedRow(Name.RelativePlacement, ifcAxis2Placement3D) Then
                Return New Matrix4(1.0, 0.0, 0.0, 0.0, 0.0, 1.0, 0.0, 0.0, 0.0, 0.0, 1.0, 0.0, 0.0, 0.0, 0.0, 1.0)
            End If

            Dim flag As Boolean = True
            Dim ifcCartesianPoint1 As Row = Nothing

            ' The same fallbacks as the containment variant apply: the origin for Location, +Z for
            ' Axis and +X for RefDirection.
            If ifcAxis2Placement3D.Helper.TryGetReferencedRow(Name.Location, ifcCartesianPoint1) AndAlso ifcCartesianPoint1.Helper.TryGetMeasureValueList(Name.Coordinates, poMeasureValueList) Then
                flag = False
            End If

            If flag Then
                poMeasureValueList = New MeasureValueList(3)
                poMeasureValueList.AddItem(0.0)
                poMeasureValueList.AddItem(0.0)
                poMeasureValueList.AddItem(0.0)
            End If

            flag = True
            Dim ifcDirection1 As Row = Nothing

            If ifcAxis2Placement3D.Helper.TryGetReferencedRow(Name.Axis, ifcDirection1) AndAlso ifcDirection1.Helper.TryGetDoubleValueList(Name.DirectionRatios, poDoubleValueList) Then
                flag = False
            End If

            If flag Then
                poDoubleValueList = New DoubleValueList(3)
                poDoubleValueList.AddItem(0.0)
                poDoubleValueList.AddItem(0.0)
                poDoubleValueList.AddItem(1.0)
            End If

            flag = True
            Dim ifcDirection2 As Row = Nothing

            If ifcAxis2Placement3D.Helper.TryGetReferencedRow(Name.RefDirection, ifcDirection2) AndAlso ifcDirection2.Helper.TryGetDoubleValueList(Name.DirectionRatios, piDoubleValueList) Then
                flag = False
            End If

            If flag Then
                piDoubleValueList = New DoubleValueList(3)
                piDoubleValueList.AddItem(1.0)
                piDoubleValueList.AddItem(0.0)
                piDoubleValueList.AddItem(0.0)
            End If

            Dim vector3_1 As New Vector3(piDoubleValueList.Items(0), piDoubleValueList.Items(1), piDoubleValueList.Items(2))
            Dim vector3_2 As New Vector3(poDoubleValueList.Items(0), poDoubleValueList.Items(1), poDoubleValueList.Items(2))
            ' Y is again Axis × RefDirection. For Axis (0,0,1) and RefDirection (0,1,0) it is
            ' (-1,0,0), giving a frame turned a quarter turn about Z.
            Dim ifcDirection3 As Vector3 = vector3_2.Cross(vector3_1)
            Dim transformationMatrix As New Matrix4(vector3_1.mX, vector3_1.mY, vector3_1.mZ, 0.0, ifcDirection3.mX, ifcDirection3.mY, ifcDirection3.mZ, 0.0, vector3_2.mX, vector3_2.mY, vector3_2.mZ, 0.0, poMeasureValueList.Items(0).Value, poMeasureValueList.Items(1).Value, poMeasureValueList.Items(2).Value, 1.0)
            ' Each level is converted for the reference geometry's length unit before it is
            ' multiplied, so every factor in the product has passed through the same conversion.
            localPlacement.Model.ReferenceGeometry3D.ConvertTransformationToReferenceGeometryUnits(transformationMatrix, CType(localPlacement.Model.ReferenceGeometry3D, ReferenceGeometryBase).LengthUnit)

            ' The parent matrix goes on the left. For an unrotated child at x=2 inside an
            ' unrotated parent at x=5, the result translates by x=7.
            Return If(localPlacement.Helper.TryGetReferencedRow(Name.PlacementRelTo, ifcLocalPlacementPlacement), GetTransformationMatrixRecursive(ifcLocalPlacementPlacement) * transformationMatrix, transformationMatrix)
        End Function

        ''' <summary>
        ''' Returns only the placement's own matrix. It does not follow PlacementRelTo and does not
        ''' convert units, so translations stay in the values stored on the cartesian point.
        ''' </summary>
        Public Shared Function GetTransformationMatrixLocal(ByVal localPlacement As Row) As Matrix4
            Dim poMeasureValueList As MeasureValueList = Nothing
            Dim poDoubleValueList As DoubleValueList = Nothing
            Dim piDoubleValueList As DoubleValueList = Nothing
            Dim ifcAxis2Placement3D As Row = Nothing

            ' Without a RelativePlacement the local frame is identity.
            If localPlacement.Helper.TryGetReferencedRow(Name.RelativePlacement, ifcAxis2Placement3D) Then
                Dim flag As Boolean = True
                Dim ifcCartesianPoint1 As Row = Nothing

                If ifcAxis2Placement3D.Helper.TryGetReferencedRow(Name.Location, ifcCartesianPoint1) AndAlso ifcCartesianPoint1.Helper.TryGetMeasureValueList(Name.Coordinates, poMeasureValueList) Then
                    flag = False
                End If

                If flag Then
                    poMeasureValueList = New MeasureValueList(3)
                    poMeasureValueList.AddItem(0.0)
                    poMeasureValueList.AddItem(0.0)
                    poMeasureValueList.AddItem(0.0)
                End If

                flag = True
                Dim ifcDirection1 As Row = Nothing

                If ifcAxis2Placement3D.Helper.TryGetReferencedRow(Name.Axis, ifcDirection1) AndAlso ifcDirection1.Helper.TryGetDoubleValueList(Name.DirectionRatios, poDoubleValueList) Then
                    flag = False
                End If

                If flag Then
                    poDoubleValueList = New DoubleValueList(3)
                    poDoubleValueList.AddItem(0.0)
                    poDoubleValueList.AddItem(0.0)
                    poDoubleValueList.AddItem(1.0)
                End If

                flag = True
                Dim ifcDirection2 As Row = Nothing

                If ifcAxis2Placement3D.Helper.TryGetReferencedRow(Name.RefDirection, ifcDirection2) AndAlso ifcDirection2.Helper.TryGetDoubleValueList(Name.DirectionRatios, piDoubleValueList) Then
                    flag = False
                End If

                If flag Then
                    piDoubleValueList = New DoubleValueList(3)
                    piDoubleValueList.AddItem(1.0)
                    piDoubleValueList.AddItem(0.0)
                    piDoubleValueList.AddItem(0.0)
                End If

                Dim vector3_1 As New Vector3(piDoubleValueList.Items(0), piDoubleValueList.Items(1), piDoubleValueList.Items(2))
                Dim vector3_2 As Vector3
                Dim axisVector As New Vector3(poDoubleValueList.Items(0), poDoubleValueList.Items(1), poDoubleValueList.Items(2))
                ' Uses the same axis layout as the recursive variants: RefDirection as X, Axis ×
                ' RefDirection as Y, Axis as Z and the location as translation.
                vector3_2 = axisVector.Cross(vector3_1)

                Return New Matrix4(vector3_1.mX, vector3_1.mY, vector3_1.mZ, 0.0, vector3_2.mX, vector3_2.mY, vector3_2.mZ, 0.0, axisVector.mX, axisVector.mY, axisVector.mZ, 0.0, poMeasureValueList.Items(0).Value, poMeasureValueList.Items(1).Value, poMeasureValueList.Items(2).Value, 1.0)
            End If

            Return New Matrix4(1.0, 0.0, 0.0, 0.0, 0.0, 1.0, 0.0, 0.0, 0.0, 0.0, 1.0, 0.0, 0.0, 0.0, 0.0, 1.0)
        End Function

        ''' <summary>
        ''' Compares the numeric values of the enum members, so the result follows their declared
        ''' order. An equal version counts as same-or-later.
        ''' </summary>
        Public Shared Function IsIfcVersionSameOrLater(ByVal version As IfcVersion, ByVal baseline As IfcVersion) As Boolean
            If version >= baseline Then
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Caches the geometry tables and columns of the view's model in the instance fields and
        ''' starts a fresh cartesian point cache. Instance methods that add context, shape or point
        ''' rows, or that read ContextOfItems, need this call first.
        ''' </summary>
        Public Sub GetTablesAndColumnsForIFCGeometryCreation(ByVal modelview As ModelView)
            Dim model As Model = modelview.Model
            ' A new dictionary on each call keeps point rows created for an earlier model from
            ' being handed out again.
            cartesianPointCache = New Dictionary(Of Point3DDouble, Row)
            productDefinitionShapeTable = model.Tables(TableName.ProductDefinitionShape)
            shapeRepresentationTable = model.Tables(TableName.ShapeRepresentation)
            geometricRepresentationContextTable = model.Tables(TableName.GeometricRepresentationContext)
            geometricRepresentationSubContextTable = model.Tables(TableName.GeometricRepresentationSubContext)
            representationSubContextTable = model.Tables(TableName.RepresentationSubContext)
            ifcProductDefinitionShapeTable = model.Tables(TableName.IfcProductDefinitionShape)
            cartesianPointTable = model.Tables(TableName.CartesianPoint)
            contextTypeColumn = geometricRepresentationContextTable.Columns(ColumnName.ContextType)
            subContextContextOfItemsColumn = geometricRepresentationSubContextTable.Columns(ColumnName.ContextOfItems)
            subContextIs3DColumn = geometricRepresentationSubContextTable.Columns(ColumnName.Is3D)
            representationSubContextContextOfItemsColumn = representationSubContextTable.Columns(ColumnName.ContextOfItems)
            representationSubContextIs3DColumn = representationSubContextTable.Columns(ColumnName.Is3D)
            ifcProductDefinitionShapeRepresentationsColumn = ifcProductDefinitionShapeTable.Columns(ColumnName.Representations)
            cartesianPointCoordinatesColumn = cartesianPointTable.Columns(Name.Coordinates)
            productDefinitionShapeRepresentationsColumn = productDefinitionShapeTable.Columns(Name.Representations)
            contextOfItemsColumn = shapeRepresentationTable.Columns(Name.ContextOfItems)
        End Sub

        'creates a new product definition shape whose representations list holds the given shape representation in place of the body representation.
        Public Sub ReplaceBodyWithNewShapeRepresentation(ByVal row As Row, ByVal keepOtherRepresentations As Boolean, ByVal shapeRepresentationRow As Row)
            Dim productDefinitionShapeRow As Row = Nothing
            Dim newProductDefinitionShapeRow As Row = Nothing
            Dim originalShapeRepresentationRow As Row = Nothing

            ' A product without a Representation reference, or whose definition shape has no
            ' readable Representations, is left unchanged.
            If Not row.Helper.TryGetReferencedRow(Name.Representation, productDefinitionShapeRow) Then Return
            Dim representationRows As RowCollection = Nothing

            If Not productDefinitionShapeRow.Helper.TryGetReferencedRows(Name.Representations, representationRows) Then Return

            For Each representationRow As Row In representationRows
                Dim identifier As String = String.Empty

                ' Identifiers are matched without regard to case through ToUpper. Each BODY entry
                ' found creates its own new definition shape, so with two BODY entries the product
                ' ends up pointing at the one created last.
                If representationRow.Helper.TryGetString(Name.RepresentationIdentifier, identifier) AndAlso identifier.ToUpper() = "BODY" Then
                    Dim referenceValue As ReferenceValue = Nothing
                    representationRow.Helper.TryGetReferenceValue(Me.contextOfItemsColumn.Key, referenceValue)
                    ' The original definition shape row is not modified. The product is pointed at
                    ' a new row, so other products that share the old row keep their
                    ' representations.
                    newProductDefinitionShapeRow = productDefinitionShapeTable.Rows.Add()
                    originalShapeRepresentationRow = shapeRepresentationRow
                    Dim representationReferences As New ReferenceValueList()
                    ' The replacement shape representation is placed first in the new list.
                    representationReferences.Add(originalShapeRepresentationRow.Reference)

                    ' Only entries whose identifier can be read and is not BODY are carried over.
                    ' Representations with no readable identifier are dropped even when
                    ' keepOtherRepresentations is True.
                    If keepOtherRepresentations Then

                        For Each otherRepresentationRow As Row In representationRows
                            Dim otherIdentifier As String = String.Empty

                            If otherRepresentationRow.Helper.TryGetString(Name.RepresentationIdentifier, otherIdentifier) AndAlso otherIdentifier.ToUpper() <> "BODY" Then
                                representationReferences.Add(otherRepresentationRow.Reference)
                            End If
                        Next
                    End If

                    newProductDefinitionShapeRow.Cells.Add(Me.productDefinitionShapeRepresentationsColumn.Key, representationReferences)
                    Dim column As ColumnBase = Nothing
                    ' The column is looked up by name on the product's own table, and the cell is
                    ' written only when that table has such a column.
                    column = row.Table.Columns(Name.Representation)

                    If column IsNot Nothing Then
                        row.Cells.Add(column.Key, newProductDefinitionShapeRow.Reference)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Finds the context of the first BODY representation of one product. contextOfItemsRow is
        ''' assigned only on success and keeps the caller's value when False is returned.
        ''' </summary>
        Public Function TryGetContextOfItemRow(ByVal sourceProductRow As Row, ByRef contextOfItemsRow As Row) As Boolean
            Dim productDefinitionShapeRow As Row = Nothing

            If sourceProductRow.Helper.TryGetReferencedRow(Name.Representation, productDefinitionShapeRow) Then
                Dim representationRows As RowCollection = Nothing

                If productDefinitionShapeRow.Helper.TryGetReferencedRows(Name.Representations, representationRows) Then

                    For Each representationRow As Row In representationRows
                        Dim identifier As String = String.Empty

                        If representationRow.Helper.TryGetString(Name.RepresentationIdentifier, identifier) AndAlso identifier.ToUpper() = "BODY" Then
                            Dim contextRow As Row = Nothing

                            ' Uses the ContextOfItems column key cached from the shape
                            ' representation table, so the initializer must have run. A BODY entry
                            ' without a context is skipped, and the search continues with the next
                            ' representation.
                            If representationRow.Helper.TryGetReferencedRow(Me.contextOfItemsColumn.Key, contextRow) Then
                                contextOfItemsRow = contextRow
                                Return True
                            End If
                        End If
                    Next
                End If
            End If

            Return False
        End Function

        ''' <summary>
        ''' Runs the same search as TryGetContextOfItemRow, but over every row of every table with
        ''' 3D reference geometry. It returns the first BODY context found, and which one that is
        ''' depends on the order of tables and rows.
        ''' </summary>
        Public Function TryGetContextOfItemRowForBodyRepresentation(ByVal model As Model, ByRef contextOfItemsRow As Row) As Boolean
            Dim productDefinitionShapeRow As Row = Nothing

            For Each table As Table In model.Tables

                If table.HasReferenceGeometry3D Then

                    For Each productRow As Row In table.Rows

                        ' productDefinitionShapeRow is shared across iterations, but it is read
                        ' only after a lookup succeeds, so a value left from an earlier product
                        ' does not take part.
                        If productRow.Helper.TryGetReferencedRow(Name.Representation, productDefinitionShapeRow) Then
                            Dim representationRows As RowCollection = Nothing

                            If productDefinitionShapeRow.Helper.TryGetReferencedRows(Name.Representations, representationRows) Then

                                For Each representationRow As Row In representationRows
                                    Dim identifier As String = String.Empty

                                    If representationRow.Helper.TryGetString(Name.RepresentationIdentifier, identifier) AndAlso identifier.ToUpper() = "BODY" Then
                                        Dim contextRow As Row = Nothing

                                        If representationRow.Helper.TryGetReferencedRow(Me.contextOfItemsColumn.Key, contextRow) Then
                                            contextOfItemsRow = contextRow
                                            Return True
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    Next
                End If
            Next

            Return False
        End Function

        ''' <summary>
        ''' Returns a cartesian point row for the given coordinates and reuses one made earlier for
        ''' the same converted point. The coordinates are first converted into model units, and that
        ''' converted point is both the cache key and the stored value, so two inputs that convert
        ''' to the same point share a row. Matching follows Point3DDouble equality on the doubles,
        ''' so values that differ in the last digit get separate rows. Points created outside this
        ''' method are not in the cache.
        ''' </summary>
        Private Function GetOrCreateCartesianPoint(ByVal model As Model, ByVal coordinates As MeasureValueList) As Row
            Dim point3DdoubleInModelUnits As Point3DDouble = model.ReferenceGeometry3D.GetPoint3DDoubleInModelUnits(New Point3DDouble(coordinates.Items(0).Value, coordinates.Items(1).Value, coordinates.Items(2).Value), model)
            Dim pointRow As Row

            If Me.cartesianPointCache.ContainsKey(point3DdoubleInModelUnits) Then
                pointRow = Me.cartesianPointCache(point3DdoubleInModelUnits)
            Else
                pointRow = Me.cartesianPointTable.Rows.Add()
                Dim measureValueList As New MeasureValueList(3)
                measureValueList.AddItem(point3DdoubleInModelUnits.X)
                measureValueList.AddItem(point3DdoubleInModelUnits.Y)
                measureValueList.AddItem(point3DdoubleInModelUnits.Z)
                pointRow.Cells.Add(Me.cartesianPointCoordinatesColumn.Key, measureValueList)
                ' The row is cached only after its Coordinates cell is written, so a cached row
                ' always carries its coordinates.
                cartesianPointCache.Add(point3DdoubleInModelUnits, pointRow)
            End If

            Return pointRow
        End Function

        ''' <summary>
        ''' Adds a row to the cached subcontext table that points its ContextOfItems at the given
        ''' row and records the 3D flag.
        ''' </summary>
        Private Function CreateGeometricRepresentationSubContext(ByVal contextOfItems As Row, ByVal is3D As Boolean) As Row
            Dim row As Row = Me.geometricRepresentationSubContextTable.Rows.Add()
            row.Cells.Add(Me.subContextContextOfItemsColumn.Key, contextOfItems.Reference)
            row.Cells.Add(Me.subContextIs3DColumn.Key, is3D)
            Return row
        End Function

        ''' <summary>
        ''' Works like CreateGeometricRepresentationSubContext but writes into the representation
        ''' subcontext table and its own columns.
        ''' </summary>
        Private Function CreateRepresentationSubContext(ByVal contextOfItems As Row, ByVal is3D As Boolean) As Row
            Dim row As Row = Me.representationSubContextTable.Rows.Add()
            row.Cells.Add(Me.representationSubContextContextOfItemsColumn.Key, contextOfItems.Reference)
            row.Cells.Add(Me.representationSubContextIs3DColumn.Key, is3D)
            Return row
        End Function

        ''' <summary>
        ''' Adds a definition shape row whose Representations cell holds the given reference list.
        ''' </summary>
        Private Function CreateProductDefinitionShape(ByVal representations As ReferenceValueList) As Row
            Dim row As Row = Me.ifcProductDefinitionShapeTable.Rows.Add()
            row.Cells.Add(Me.ifcProductDefinitionShapeRepresentationsColumn.Key, representations)
            Return row
        End Function

        ''' <summary>
        ''' Adds a context row whose context type column holds a one-element reference list naming
        ''' the given row.
        ''' </summary>
        Private Function CreateGeometricRepresentationContext(ByVal contextOfItems As Row) As Row
            Dim referenceValueList As New ReferenceValueList()
            Dim row As Row = Me.geometricRepresentationContextTable.Rows.Add()
            referenceValueList.Add(contextOfItems.Reference)
            row.Cells.Add(Me.contextTypeColumn.Key, referenceValueList)
            Return row
        End Function

        ''' <summary>
        ''' The reference list starts with modelContext, followed by each subcontext in the
        ''' collection's order. An empty collection gives a one-element list.
        ''' </summary>
        Private Function CreateGeometricRepresentationContextWithSubContexts(ByVal modelContext As Row, ByVal subContextRows As RowCollection) As Row
            Dim referenceValueList As New ReferenceValueList()
            Dim row As Row = Me.geometricRepresentationContextTable.Rows.Add()
            referenceValueList.Add(modelContext.Reference)

            For Each subContextRow As Row In subContextRows
                referenceValueList.Add(subContextRow.Reference)
            Next

            row.Cells.Add(Me.contextTypeColumn.Key, referenceValueList)
            Return row
        End Function

        ''' <summary>
        ''' Converts a length from the given unit into the model's length unit. When no conversion
        ''' exists, a warning is reported, False is returned and newValue is left as the caller set
        ''' it.
        ''' </summary>
        Private Function TryConvertLengthValue(ByVal model As Model, ByVal unit As LengthUnit, ByVal value As Double, ByRef newValue As Double) As Boolean
            If Application.UnitUtility.CanConvertMeasureValue(unit, model.Units.LengthUnit) Then
                newValue = Application.UnitUtility.ConvertMeasureValue(value, unit, model.Units.LengthUnit)
                Return True
            End If

            ReportWarning("the length values will not be converted because no conversion method between the selected length units of the 3D shape representation and the current model is available.")
            Return False
        End Function

        ''' <summary>
        ''' The source unit is the area unit that GetAreaUnit builds from the reference geometry's
        ''' length unit, and the target is the model's area unit. On failure it behaves like
        ''' TryConvertLengthValue.
        ''' </summary>
        Private Function TryConvertAreaValue(ByVal model As Model, ByVal value As Double, ByRef newValue As Double) As Boolean
            Dim areaUnit1 As UnitDefinitionBase = GetAreaUnit(model)

            If Application.UnitUtility.CanConvertMeasureValue(areaUnit1, model.Units.AreaUnit) Then
                newValue = Application.UnitUtility.ConvertMeasureValue(value, areaUnit1, model.Units.AreaUnit)
                Return True
            End If

            ReportWarning("the length values will not be converted because no conversion method between the selected length units of the 3D shape representation and the current model is available.")
            Return False
        End Function

        ''' <summary>
        ''' The source unit is the volume unit built from the reference geometry's length unit by
        ''' GetVolumeUnit. On failure a warning is reported and newValue is not assigned.
        ''' </summary>
        Private Function TryConvertVolumeValue(ByVal model As Model, ByVal value As Double, ByRef newValue As Double) As Boolean
            Dim volumeUnit1 As UnitDefinitionBase = GetVolumeUnit(model)

            If Application.UnitUtility.CanConvertMeasureValue(volumeUnit1, model.Units.VolumeUnit) Then
                newValue = Application.UnitUtility.ConvertMeasureValue(value, volumeUnit1, model.Units.VolumeUnit)
                Return True
            End If

            ReportWarning("the volume values will not be converted because no conversion method between the selected volume units of the 3D shape representation and the current model is available.")
            Return False
        End Function

        ''' <summary>
        ''' Maps the name of the reference geometry's length unit to an area unit of the same name.
        ''' The length unit must be a DimensionalUnit, otherwise the CType cast throws.
        ''' </summary>
        Private Function GetAreaUnit(ByVal model As Model) As UnitDefinitionBase
            Dim unitName As DimensionalUnitName = CType(CType(model.ReferenceGeometry3D, ReferenceGeometryBase).LengthUnit, DimensionalUnit).UnitName

            Select Case unitName
                Case DimensionalUnitName.Millimetre
                    Return New AreaUnit(DimensionalUnitName.Millimetre)
                Case DimensionalUnitName.Centimetre
                    Return New AreaUnit(DimensionalUnitName.Centimetre)
                Case DimensionalUnitName.Decimeter
                    Return New AreaUnit(DimensionalUnitName.Decimeter)
                Case DimensionalUnitName.Inch
                    Return New AreaUnit(DimensionalUnitName.Inch)
                Case DimensionalUnitName.Foot
                    Return New AreaUnit(DimensionalUnitName.Foot)
                Case DimensionalUnitName.Yard
                    Return New AreaUnit(DimensionalUnitName.Yard)
                Case DimensionalUnitName.Metre
                    Return New AreaUnit(DimensionalUnitName.Metre)
                ' Unlisted names give the same result as the explicit Metre case.
                Case Else
                    Return New AreaUnit(DimensionalUnitName.Metre)
            End Select
        End Function

        ''' <summary>
        ''' Uses the same mapping as GetAreaUnit but produces volume units, and unlisted names also
        ''' fall back to metre.
        ''' </summary>
        Private Function GetVolumeUnit(ByVal model As Model) As UnitDefinitionBase
            Dim unitName As DimensionalUnitName = CType(CType(model.ReferenceGeometry3D, ReferenceGeometryBase).LengthUnit, DimensionalUnit).UnitName

            Select Case unitName
                Case DimensionalUnitName.Millimetre
                    Return New VolumeUnit(DimensionalUnitName.Millimetre)
                Case DimensionalUnitName.Centimetre
                    Return New VolumeUnit(DimensionalUnitName.Centimetre)
                Case DimensionalUnitName.Decimeter
                    Return New VolumeUnit(DimensionalUnitName.Decimeter)
                Case DimensionalUnitName.Inch
                    Return New VolumeUnit(DimensionalUnitName.Inch)
                Case DimensionalUnitName.Foot
                    Return New VolumeUnit(DimensionalUnitName.Foot)
                Case DimensionalUnitName.Yard
                    Return New VolumeUnit(DimensionalUnitName.Yard)
                Case DimensionalUnitName.Metre
                    Return New VolumeUnit(DimensionalUnitName.Metre)
                Case Else
                    Return New VolumeUnit(DimensionalUnitName.Metre)
            End Select
        End Function

        ''' <summary>
        ''' Creates an owner history graph of six new rows and returns its root. The owner history
        ''' points to a person-and-organization row, which points to a person row and an
        ''' organization row, and to an application row, which points to a developer organization
        ''' row. Fixed identification strings are written, the person row gets no cells, State is
        ''' set to "In Progress" and the creation date is set to the current UTC time.
        ''' </summary>
        Public Function CreateLorrevanOwnerHistory(model As Model) As Row
            Dim ifcOwnerHistoryTable As Table = model.Tables(TableName.IfcOwnerHistory)
            Dim ifcPersonAndOrgTable As Table = model.Tables(TableName.IfcPersonAndOrganization)
            Dim ifcApplicationTable As Table = model.Tables(TableName.IfcApplication)
            Dim ifcPersonTable As Table = model.Tables(TableName.IfcPerson)
            Dim ifcOrganizationTable As Table = model.Tables(TableName.IfcOrganization)
            ' Both organization variables refer to the same table, so the owning organization and
            ' the developer organization are two rows of one table.
            Dim ifcDeveloperOrganizationTable As Table = model.Tables(TableName.IfcOrganization)
            ' The creation date is the number of seconds elapsed since the Unix epoch in UTC,
            ' turned into an Integer by CInt, which rounds the fractional part.
            Dim timestamp As Integer = CInt((DateTime.UtcNow - New DateTime(1970, 1, 1, 0, 0, 0)).TotalSeconds)

            ' All rows are added before any cell is filled, so every reference written below
            ' points at a row that already exists.
            Dim ownerHistoryRow As Row = ifcOwnerHistoryTable.Rows.Add()
            'IfcPersonAndOrganization --> OwningUser
            Dim personAndOrgRow As Row = ifcPersonAndOrgTable.Rows.Add()
            'IfcApplication --> OwningApplication
            Dim applicationRow As Row = ifcApplicationTable.Rows.Add()
            'IfcPerson --> ThePerson
            Dim personRow As Row = ifcPersonTable.Rows.Add()
            'IfcOrganization --> TheOrganization
            Dim organizationRow As Row = ifcOrganizationTable.Rows.Add()
            'IfcOrganization --> ApplicationDeveloper
            Dim applicationDeveloperRow As Row = ifcDeveloperOrganizationTable.Rows.Add()

            Dim columnBase As ColumnBase = ifcOwnerHistoryTable.Columns(Name.OwningUser)
            ownerHistoryRow.Cells.Add(columnBase.Key, personAndOrgRow.Reference)

            columnBase = ifcOwnerHistoryTable.Columns(Name.OwningApplication)
            ownerHistoryRow.Cells.Add(columnBase.Key, applicationRow.Reference)

            columnBase = ifcOwnerHistoryTable.Columns(Name.State)
            ownerHistoryRow.Cells.Add(columnBase.Key, "In Progress")

            columnBase = ifcOwnerHistoryTable.Columns(Name.CreationDate)
            ownerHistoryRow.Cells.Add(columnBase.Key, timestamp)

            ' The person and the organization are tied together only through this row. The person
            ' row itself stays empty.
            columnBase = ifcPersonAndOrgTable.Columns(Name.ThePerson)
            personAndOrgRow.Cells.Add(columnBase.Key, personRow.Reference)

            columnBase = ifcPersonAndOrgTable.Columns(Name.TheOrganization)
            personAndOrgRow.Cells.Add(columnBase.Key, organizationRow.Reference)

            columnBase = ifcOrganizationTable.Columns(Name.Identification)
            organizationRow.Cells.Add(columnBase.Key, "Lorrevan AB")

            columnBase = ifcApplicationTable.Columns(Name.ApplicationDeveloper)
            applicationRow.Cells.Add(columnBase.Key, applicationDeveloperRow.Reference)

            columnBase = ifcApplicationTable.Columns(Name.ApplicationFullName)
            applicationRow.Cells.Add(columnBase.Key, "Lorrevan Developer")

            columnBase = ifcApplicationTable.Columns(Name.Version)
            applicationRow.Cells.Add(columnBase.Key, "Lorrevan Developer")

            columnBase = ifcApplicationTable.Columns(Name.ApplicationIdentifier)
            applicationRow.Cells.Add(columnBase.Key, "Lorrevan Developer")

            columnBase = ifcDeveloperOrganizationTable.Columns(Name.Identification)
            applicationDeveloperRow.Cells.Add(columnBase.Key, "Lorrevan Developer")

            Return ownerHistoryRow

        End Function

        ''' <summary>
        ''' Writes a matrix into the model as a new placement chain and attaches it to the row: a
        ''' cartesian point, Axis and RefDirection directions, an axis placement that uses them, and
        ''' a local placement. It returns the local placement. Elements 12 to 14 become the
        ''' location, 8 to 10 the Axis and 0 to 2 the RefDirection. The Y axis in elements 4 to 6 is
        ''' not stored, because the readers rebuild it as Axis × RefDirection. Each call adds five
        ''' rows and shares nothing with earlier points or directions.
        ''' </summary>
        Public Function CreateAndAddLocalPlacement(ByVal row As Row, ByVal parentPlacement As Row, ByVal matrix As Matrix4) As Row
            Dim ifcCartesianPointTable As Table = row.Model.Tables(TableName.CartesianPoint)
            Dim coordinatesColumn As ColumnBase = ifcCartesianPointTable.Columns(Name.Coordinates)
            Dim cartesianPointRow As Row = Nothing
            cartesianPointRow = ifcCartesianPointTable.Rows.Add()

            ' The matrix goes through the same reference-geometry unit conversion that the readers
            ' apply, before its elements are copied out.
            row.Model.ReferenceGeometry3D.ConvertTransformationToReferenceGeometryUnits(matrix, CType(row.Model.ReferenceGeometry3D, ReferenceGeometryBase).LengthUnit)

            Dim coordinates As New MeasureValueList()
            ' For the identity matrix the location is (0,0,0), the Axis (0,0,1) and the
            ' RefDirection (1,0,0), which are also the defaults the readers fall back to.
            coordinates.AddItem(New MeasureValue(matrix.Get()(12)))
            coordinates.AddItem(New MeasureValue(matrix.Get()(13)))
            coordinates.AddItem(New MeasureValue(matrix.Get()(14)))

            cartesianPointRow.Cells.Add(coordinatesColumn.Key, coordinates)

            Dim ifcDirectionTable As Table = row.Model.Tables(TableName.Direction)
            Dim directionRatiosColumn As ColumnBase = ifcDirectionTable.Columns(Name.DirectionRatios)
            Dim ifcDirectionRow1 As Row = Nothing
            ifcDirectionRow1 = ifcDirectionTable.Rows.Add()

            Dim directionRatios1 As New DoubleValueList()
            directionRatios1.AddItem(matrix.Get()(8))
            directionRatios1.AddItem(matrix.Get()(9))
            directionRatios1.AddItem(matrix.Get()(10))

            ifcDirectionRow1.Cells.Add(directionRatiosColumn.Key, directionRatios1)

            Dim ifcDirectionRow2 As Row = Nothing
            ifcDirectionRow2 = ifcDirectionTable.Rows.Add()

            Dim directionRatios2 As New DoubleValueList()
            directionRatios2.AddItem(matrix.Get()(0))
            directionRatios2.AddItem(matrix.Get()(1))
            directionRatios2.AddItem(matrix.Get()(2))

            ifcDirectionRow2.Cells.Add(directionRatiosColumn.Key, directionRatios2)

            Dim ifcAxis2Placement3DTable As Table = row.Model.Tables(TableName.Axis2Placement3D)

            Dim locationColumn As ColumnBase = ifcAxis2Placement3DTable.Columns(Name.Location)
            Dim axisColumn As ColumnBase = ifcAxis2Placement3DTable.Columns(Name.Axis)
            Dim refDirectionColumn As ColumnBase = ifcAxis2Placement3DTable.Columns(Name.RefDirection)

            Dim ifcAxis2Placement3DRow As Row = Nothing
            ifcAxis2Placement3DRow = ifcAxis2Placement3DTable.Rows.Add()
            ifcAxis2Placement3DRow.Cells.Add(locationColumn.Key, cartesianPointRow.Reference)
            ifcAxis2Placement3DRow.Cells.Add(axisColumn.Key, ifcDirectionRow1.Reference)
            ifcAxis2Placement3DRow.Cells.Add(refDirectionColumn.Key, ifcDirectionRow2.Reference)

            Dim ifcLocalPlacementTable As Table = row.Model.Tables(TableName.IfcLocalPlacement)

            Dim placementRelToColumn As ColumnBase = ifcLocalPlacementTable.Columns(Name.PlacementRelTo)
            Dim relativePlacementColumn As ColumnBase = ifcLocalPlacementTable.Columns(Name.RelativePlacement)

            Dim ifcLocalPlacementRow As Row = Nothing
            ifcLocalPlacementRow = ifcLocalPlacementTable.Rows.Add()

            ' Without a parent the placement gets no PlacementRelTo and becomes a root, which is
            ' where GetTransformationMatrixRecursive stops.
            If parentPlacement IsNot Nothing Then
                ifcLocalPlacementRow.Cells.Add(placementRelToColumn.Key, parentPlacement.Reference)
            End If
            ifcLocalPlacementRow.Cells.Add(relativePlacementColumn.Key, ifcAxis2Placement3DRow.Reference)

            ' The owning row's table is expected to have an ObjectPlacement column. The new local
            ' placement's reference is written into it.
            Dim objectPlacementColumn As ColumnBase = row.Table.Columns(Name.ObjectPlacement)
            row.Cells.Add(objectPlacementColumn.Key, ifcLocalPlacementRow.Reference)

            Return ifcLocalPlacementRow

        End Function

        ''' <summary>
        ''' Shortcut for the three-argument overload with undoable set to False.
        ''' </summary>
        Public Function ReplaceRelativePlacementForLocalPlacement(ByVal localPlacement As Row, ByVal matrix As Matrix4) As Row
            Return ReplaceRelativePlacementForLocalPlacement(localPlacement, matrix, False)
        End Function

        ''' <summary>
        ''' Builds a new point, two directions and an axis placement from the matrix in the same way
        ''' as CreateAndAddLocalPlacement. It then points the given placement's RelativePlacement at
        ''' the new axis placement through a SetCellValues command. PlacementRelTo and the
        ''' previously referenced axis placement rows are not changed. Returns the same placement.
        ''' </summary>
        Public Function ReplaceRelativePlacementForLocalPlacement(ByVal localPlacement As Row, ByVal matrix As Matrix4, ByVal undoable As Boolean) As Row
            ' When the input is Nothing, Nothing is returned before any row is created.
            If localPlacement Is Nothing Then
                Return Nothing
            End If

            Dim ifcCartesianPointTable As Table = localPlacement.Model.Tables(TableName.CartesianPoint)
            Dim coordinatesColumn As ColumnBase = ifcCartesianPointTable.Columns(Name.Coordinates)
            Dim cartesianPointRow As Row = Nothing
            cartesianPointRow = ifcCartesianPointTable.Rows.Add()

            ' The matrix is converted for the reference geometry's length unit before its elements
            ' are split out.
            localPlacement.Model.ReferenceGeometry3D.ConvertTransformationToReferenceGeometryUnits(matrix, CType(localPlacement.Model.ReferenceGeometry3D, ReferenceGeometryBase).LengthUnit)

            Dim coordinates As New MeasureValueList()
            coordinates.AddItem(New MeasureValue(matrix.Get()(12)))
            coordinates.AddItem(New MeasureValue(matrix.Get()(13)))
            coordinates.AddItem(New MeasureValue(matrix.Get()(14)))

            cartesianPointRow.Cells.Add(coordinatesColumn.Key, coordinates)

            Dim ifcDirectionTable As Table = localPlacement.Model.Tables(TableName.Direction)
            Dim directionRatiosColumn As ColumnBase = ifcDirectionTable.Columns(Name.DirectionRatios)
            Dim ifcDirectionRow1 As Row = Nothing
            ifcDirectionRow1 = ifcDirectionTable.Rows.Add()

            Dim directionRatios1 As New DoubleValueList()
            directionRatios1.AddItem(matrix.Get()(8))
            directionRatios1.AddItem(matrix.Get()(9))
            directionRatios1.AddItem(matrix.Get()(10))

            ifcDirectionRow1.Cells.Add(directionRatiosColumn.Key, directionRatios1)

            Dim ifcDirectionRow2 As Row = Nothing
            ifcDirectionRow2 = ifcDirectionTable.Rows.Add()

            Dim directionRatios2 As New DoubleValueList()
            directionRatios2.AddItem(matrix.Get()(0))
            directionRatios2.AddItem(matrix.Get()(1))
            directionRatios2.AddItem(matrix.Get()(2))

            ifcDirectionRow2.Cells.Add(directionRatiosColumn.Key, directionRatios2)

            Dim ifcAxis2Placement3DTable As Table = localPlacement.Model.Tables(TableName.Axis2Placement3D)

            Dim locationColumn As ColumnBase = ifcAxis2Placement3DTable.Columns(Name.Location)
            Dim axisColumn As ColumnBase = ifcAxis2Placement3DTable.Columns(Name.Axis)
            Dim refDirectionColumn As ColumnBase = ifcAxis2Placement3DTable.Columns(Name.RefDirection)

            Dim ifcAxis2Placement3DRow As Row = Nothing
            ifcAxis2Placement3DRow = ifcAxis2Placement3DTable.Rows.Add()

            ifcAxis2Placement3DRow.Cells.Add(locationColumn.Key, cartesianPointRow.Reference)
            ifcAxis2Placement3DRow.Cells.Add(axisColumn.Key, ifcDirectionRow1.Reference)
            ifcAxis2Placement3DRow.Cells.Add(refDirectionColumn.Key, ifcDirectionRow2.Reference)

            'point the local placement's relative placement to the new ifcAxis2Placement3D
            Dim columnBase As ColumnBase = localPlacement.Model.Tables(TableName.IfcLocalPlacement).Columns(Name.RelativePlacement)

            ' The RelativePlacement column comes from the IfcLocalPlacement table, so
            ' localPlacement is expected to be a row of that table.
            Dim commandEngine As CommandEngine = CommandEngine.Create()

            ' When undoScopeBegun is True, this call opens and closes no scope of its own, either
            ' because one is already open or because the change is not undoable. Only when
            ' undoable is True and no scope is open does it begin a scope, which it ends after the
            ' command.
            Dim undoScopeBegun As Boolean

            If commandEngine.IsInUndoScope OrElse Not undoable Then
                undoScopeBegun = True
            Else
                undoScopeBegun = False
                commandEngine.BeginUndoScope()
            End If

            Dim setCellValuesCommand As New SetCellValues(columnBase, localPlacement, CType(ifcAxis2Placement3DRow.Reference, CellValueBase))

            ' Undoable changes go through DoModelCommandWithUndo. Otherwise the same command runs
            ' through DoModelCommand.
            If undoable Then
                commandEngine.DoModelCommandWithUndo(localPlacement.Model, setCellValuesCommand)
            Else
                commandEngine.DoModelCommand(localPlacement.Model, setCellValuesCommand)
            End If

            If Not undoScopeBegun Then
                commandEngine.EndUndoScope()
            End If

            Return localPlacement
        End Function

        ''' <summary>
        ''' Decides whether a shape representation is 3D. It checks the identifier first, accepting
        ''' Body, Facetation, Box or CSG in any case. If that fails, it checks whether any item
        ''' belongs to a table whose name Has3DGeometryItem accepts, so a representation with
        ''' another identifier, or none, can still count as 3D through its items.
        ''' </summary>
        Public Shared Function Has3DRepresentationIdentifier(ByVal shapeRepresentationRow As Row) As Boolean
            Dim result As Boolean = False
            Dim str As String = String.Empty

            If shapeRepresentationRow.Helper.TryGetString(Name.RepresentationIdentifier, str) AndAlso Not String.IsNullOrEmpty(str) AndAlso (str.Equals("BODY", StringComparison.OrdinalIgnoreCase) OrElse str.Equals("Facetation", StringComparison.OrdinalIgnoreCase) OrElse str.Equals("Box", StringComparison.OrdinalIgnoreCase) OrElse str.Equals("CSG", StringComparison.OrdinalIgnoreCase)) Then
                result = True
            End If

            If Not result Then
                Dim itemRows As RowCollection = Nothing

                '3D Rows might not always be the items of the ifcshaperepresentation. In case there is no representationidentifier.
                If shapeRepresentationRow.Helper.TryGetReferencedRows(Name.Items, itemRows) Then

                    For Each itemRow As Row In itemRows

                        ' The loop does not stop at the first match; one matching item is enough
                        ' to set the result.
                        If Has3DGeometryItem(itemRow.Table.Name) Then
                            result = True
                        End If

                    Next
                End If
            End If

            ' This returns the value of result unchanged.
            Return If(result, True, False)

        End Function

        ''' <summary>
        ''' Tells from an entity or table name whether it belongs to a fixed set of geometry items.
        ''' The name with the Ifc prefix removed only picks a family, by its start or, for shells,
        ''' by its end. The decision is an exact comparison of the full entityName that ignores
        ''' case. Example: "IFCEXTRUDEDAREASOLID" enters the ExtrudedAreaSolid branch and matches
        ''' "IfcExtrudedAreaSolid", so the result is True. "IfcExtrudedAreaSolidX" enters the same
        ''' branch but matches no full name, so the result is False.
        ''' </summary>
        Public Shared Function Has3DGeometryItem(ByVal entityName As String) As Boolean
            Dim str As String = String.Empty

            str = RemovePrefix(entityName, "Ifc", False)

            ' Since the full names compared all begin with "Ifc", a name that lacks that prefix
            ' never returns True, whichever branch it enters.
            If str.StartsWith("AdvancedBrep", StringComparison.OrdinalIgnoreCase) Then

                If entityName.Equals("IfcAdvancedBrepWithVoids", StringComparison.OrdinalIgnoreCase) Then
                    Return True
                End If

                If entityName.Equals("IfcAdvancedBrep", StringComparison.OrdinalIgnoreCase) Then
                    Return True
                End If
            ElseIf str.StartsWith("BooleanClippingResult", StringComparison.OrdinalIgnoreCase) Then

                If entityName.Equals("IfcBooleanClippingResult", StringComparison.OrdinalIgnoreCase) Then
                    Return True
                End If

                If entityName.Equals("IfcBooleanClippingResultWithVoids", StringComparison.OrdinalIgnoreCase) Then
                    Return True
                End If

                If entityName.Equals("IfcBooleanClippingResultWithTrimCurves", StringComparison.OrdinalIgnoreCase) Then
                    Return True
                End If

                If entityName.Equals("IfcBooleanClippingResultWithTrimCurvesWithVoids", StringComparison.OrdinalIgnoreCase) Then
                    Return True
                End If

                If entityName.Equals("IfcBooleanClippingTrimmedResult", StringComparison.OrdinalIgnoreCase) Then
                    Return True
                End If

                If entityName.Equals("IfcBooleanClippingTrimmedResultWithVoids", StringComparison.OrdinalIgnoreCase) Then
                    Return True
                End If

                If entityName.Equals("IfcBooleanClippingTrimmedResultWithTrimCurves", StringComparison.OrdinalIgnoreCase) Then
                    Return True
                End If

                If entityName.Equals("IfcBooleanClippingTrimmedResultWithTrimCurvesWithVoids", StringComparison.OrdinalIgnoreCase) Then
                    Return True
                End If
            ElseIf str.StartsWith("ExtrudedAreaSolid", StringComparison.OrdinalIgnoreCase) Then

                If entityName.Equals("IfcExtrudedAreaSolidTapered", StringComparison.OrdinalIgnoreCase) Then
                    Return True
                End If

                If entityName.Equals("IfcExtrudedAreaSolid", StringComparison.OrdinalIgnoreCase) Then
                    Return True
                End If
            ElseIf str.StartsWith("Face", StringComparison.OrdinalIgnoreCase) Then

                If entityName.Equals("IfcFaceBasedSurfaceModel", StringComparison.OrdinalIgnoreCase) Then
                    Return True
                End If

                If entityName.Equals("IfcFaceOuterBound", StringComparison.OrdinalIgnoreCase) Then
                    Return True
                End If

                If entityName.Equals("IfcFace", StringComparison.OrdinalIgnoreCase) Then
                    Return True
                End If

                If entityName.Equals("IfcFaceSurface", StringComparison.OrdinalIgnoreCase) Then
                    Return True
                End If
            ElseIf str.EndsWith("Shell", StringComparison.OrdinalIgnoreCase) Then

                If entityName.Equals("IfcOpenShell", StringComparison.OrdinalIgnoreCase) Then
                    Return True
                End If

                If entityName.Equals("IfcClosedShell", StringComparison.OrdinalIgnoreCase) Then
                    Return True
                End If
            ElseIf str.StartsWith("Axis2Placement", StringComparison.OrdinalIgnoreCase) AndAlso entityName.Equals("IfcAxis2Placement2D", StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If

            ' Names outside every family, and names in a family that match none of its full names,
            ' return False.
            Return False
        End Function

        ''' <summary>
        ''' Normalizes the geometric contexts of a model so that the project references one Model
        ''' context and one Plan context, with six named subcontexts: Body, Box, Profile, Axis and
        ''' Footprint under Model, and Annotation under Plan. Existing rows are reused when their
        ''' type or identifier matches, and missing ones are created. Representations are relinked
        ''' to the matching subcontext. Contexts of other types and subcontexts with other
        ''' identifiers or none are removed. On return all six ByRef subcontext rows are set.
        ''' </summary>
        Public Shared Sub FixGeometryContexts(ByVal model As Model, ByVal projectRow As Row, ByRef bodySubContextRow As Row, ByRef boxSubContextRow As Row, ByRef profileSubContextRow As Row, ByRef axisSubContextRow As Row, ByRef annotationSubContextRow As Row, ByRef footprintSubContextRow As Row)
            Dim doubleTargetScale As DoubleValue = Nothing
            Dim intCoordinateSpaceDimension As IntegerValue = Nothing
            Dim doublePrecision As DoubleValue = Nothing
            Dim refWorldCoordinateSystem As ReferenceValue = Nothing
            Dim refTrueNorth As ReferenceValue = Nothing
            Dim geometricRepresentationContextTable As Table = Nothing
            Dim geometricRepresentationSubContextTable As Table = Nothing
            ' This Shared method looks up its own tables and columns and does not use the instance
            ' fields.
            geometricRepresentationContextTable = model.Tables(TableName.IfcGeometricRepresentationContext)
            geometricRepresentationSubContextTable = model.Tables(TableName.IfcGeometricRepresentationSubContext)

            Dim contextTypeColumn As ColumnBase = Nothing
            Dim coordinateSpaceDimensionColumn As ColumnBase = Nothing
            Dim precisionColumn As ColumnBase = Nothing
            Dim worldCoordinateSystemColumn As ColumnBase = Nothing
            Dim trueNorthColumn As ColumnBase = Nothing
            Dim parentContextColumn As ColumnBase = Nothing
            Dim targetScaleColumn As ColumnBase = Nothing
            Dim targetViewColumn As ColumnBase = Nothing
            Dim subContextIdentifierColumn As ColumnBase = Nothing
            Dim subContextTypeColumn As ColumnBase = Nothing
            contextTypeColumn = geometricRepresentationContextTable.Columns(Name.ContextType)
            coordinateSpaceDimensionColumn = geometricRepresentationContextTable.Columns(ColumnName.CoordinateSpaceDimension)
            precisionColumn = geometricRepresentationContextTable.Columns(ColumnName.Precision)
            worldCoordinateSystemColumn = geometricRepresentationContextTable.Columns(ColumnName.WorldCoordinateSystem)
            trueNorthColumn = geometricRepresentationContextTable.Columns(ColumnName.TrueNorth)
            subContextIdentifierColumn = geometricRepresentationSubContextTable.Columns(Name.ContextIdentifier)
            subContextTypeColumn = geometricRepresentationSubContextTable.Columns(Name.ContextType)
            parentContextColumn = geometricRepresentationSubContextTable.Columns(Name.ParentContext)
            targetScaleColumn = geometricRepresentationSubContextTable.Columns(ColumnName.TargetScale)
            targetViewColumn = geometricRepresentationSubContextTable.Columns(ColumnName.TargetView)

            Dim modelRepresentationContextExists As Boolean = False
            Dim planRepresentationContextExists As Boolean = False
            Dim annotationIdentifier As Boolean = False
            Dim boxIdentifier As Boolean = False
            Dim axisIdentifier As Boolean = False
            Dim footprintIdentifier As Boolean = False
            Dim profileIdentifier As Boolean = False
            Dim bodyIdentifier As Boolean = False
            Dim modelRepresentationContext As Row = Nothing
            Dim planRepresentationContext As Row = Nothing
            Dim otherRepresentationContextRows As New List(Of Row)
            Dim subContextsToDelete As New List(Of Row)

            'check if there are existing model and plan context nodes
            For Each geometricRepresentationRow As Row In geometricRepresentationContextTable.Rows
                ' Context type is matched without regard to case. If several rows share a type,
                ' the last one is used, and the earlier ones are neither referenced by the project
                ' nor queued for removal. Rows without a readable context type are ignored.
                Dim stringContextType As String = String.Empty

                If geometricRepresentationRow.Helper.TryGetString(Name.ContextType, stringContextType) Then

                    If stringContextType.Equals("Model", StringComparison.OrdinalIgnoreCase) Then
                        modelRepresentationContextExists = True
                        modelRepresentationContext = geometricRepresentationRow
                    ElseIf stringContextType.Equals("Plan", StringComparison.OrdinalIgnoreCase) Then
                        planRepresentationContextExists = True
                        planRepresentationContext = geometricRepresentationRow
                    Else
                        otherRepresentationContextRows.Add(geometricRepresentationRow)
                    End If
                End If
            Next

            Dim coordinateSpaceDimensionExists As Boolean = False
            Dim precisionExists As Boolean = False
            Dim worldCoordinateSystemExists As Boolean = False
            Dim trueNorthExists As Boolean = False

            ' Attribute values are gathered only when a Model or Plan context has to be created,
            ' so the new context can copy precision, dimension and world coordinate system from a
            ' context that is about to be removed.
            If Not modelRepresentationContextExists OrElse Not planRepresentationContextExists Then

                For Each rcRow As Row In otherRepresentationContextRows

                    If Not coordinateSpaceDimensionExists AndAlso rcRow.Helper.TryGetIntegerValue(coordinateSpaceDimensionColumn.Key, intCoordinateSpaceDimension) Then
                        coordinateSpaceDimensionExists = True
                    End If

                    If Not precisionExists AndAlso rcRow.Helper.TryGetDoubleValue(precisionColumn.Key, doublePrecision) Then
                        precisionExists = True
                    End If

                    If Not worldCoordinateSystemExists AndAlso rcRow.Helper.TryGetReferenceValue(worldCoordinateSystemColumn.Key, refWorldCoordinateSystem) Then
                        worldCoordinateSystemExists = True
                    End If

                    If Not trueNorthExists AndAlso rcRow.Helper.TryGetReferenceValue(trueNorthColumn.Key, refTrueNorth) Then
                        trueNorthExists = True
                    End If

                    ' Each attribute is taken from the first context that has it, and the search
                    ' stops once all four are found.
                    If coordinateSpaceDimensionExists AndAlso precisionExists AndAlso worldCoordinateSystemExists AndAlso trueNorthExists Then Exit For
                Next
            End If

            ' A new Model context uses the gathered values or the defaults: dimension 3, precision
            ' 0.00001 and a fresh world coordinate system at the origin with Axis +Z and
            ' RefDirection +X.
            If Not modelRepresentationContextExists Then
                Dim modelRepresentationContextRow As Row = Nothing
                modelRepresentationContextRow = geometricRepresentationContextTable.Rows.Add()
                modelRepresentationContextRow.Cells.Add(contextTypeColumn.Key, "Model")

                If coordinateSpaceDimensionExists Then
                    modelRepresentationContextRow.Cells.Add(coordinateSpaceDimensionColumn.Key, CType(intCoordinateSpaceDimension, CellValueBase))
                Else
                    modelRepresentationContextRow.Cells.Add(coordinateSpaceDimensionColumn.Key, 3)
                End If

                If precisionExists Then
                    modelRepresentationContextRow.Cells.Add(precisionColumn.Key, CType(doublePrecision, CellValueBase))
                Else
                    modelRepresentationContextRow.Cells.Add(precisionColumn.Key, 0.00001)
                End If

                If worldCoordinateSystemExists Then
                    modelRepresentationContextRow.Cells.Add(worldCoordinateSystemColumn.Key, refWorldCoordinateSystem)
                Else
                    ' Only the wrapper's row reference ends up in the context cell.
                    Dim worldCoordinateSystem As New Models.Ifc4.IfcAxis2Placement3D(model)

                    worldCoordinateSystem.Axis = New Models.Ifc4.IfcDirection(model)
                    worldCoordinateSystem.Axis.DirectionRatios = New List(Of Double)(3) From {0, 0, 1}
                    worldCoordinateSystem.Location = New Models.Ifc4.IfcCartesianPoint(model)
                    worldCoordinateSystem.Location.Coordinates = New List(Of Double)(3) From {0, 0, 0}
                    worldCoordinateSystem.RefDirection = New Models.Ifc4.IfcDirection(model)
                    worldCoordinateSystem.RefDirection.DirectionRatios = New List(Of Double)(3) From {1, 0, 0}

                    modelRepresentationContextRow.Cells.Add(worldCoordinateSystemColumn.Key, worldCoordinateSystem.Row.Reference)
                End If

                modelRepresentationContext = modelRepresentationContextRow
            End If

            ' The Plan context is built the same way. When no world coordinate system was
            ' gathered, it gets a separate new one instead of sharing the Model context's.
            If Not planRepresentationContextExists Then
                Dim planRepresentationContextRow As Row = Nothing

                planRepresentationContextRow = geometricRepresentationContextTable.Rows.Add()
                planRepresentationContextRow.Cells.Add(contextTypeColumn.Key, "Plan")

                If coordinateSpaceDimensionExists Then
                    planRepresentationContextRow.Cells.Add(coordinateSpaceDimensionColumn.Key, CType(intCoordinateSpaceDimension, CellValueBase))
                Else
                    planRepresentationContextRow.Cells.Add(coordinateSpaceDimensionColumn.Key, 3)
                End If

                If precisionExists Then
                    planRepresentationContextRow.Cells.Add(precisionColumn.Key, CType(doublePrecision, CellValueBase))
                Else
                    planRepresentationContextRow.Cells.Add(precisionColumn.Key, 0.00001)
                End If

                If worldCoordinateSystemExists Then
                    planRepresentationContextRow.Cells.Add(worldCoordinateSystemColumn.Key, refWorldCoordinateSystem)
                Else
                    Dim worldCoordinateSystem2 As New Models.Ifc4.IfcAxis2Placement3D(model)

                    worldCoordinateSystem2.Axis = New Models.Ifc4.IfcDirection(model)
                    worldCoordinateSystem2.Axis.DirectionRatios = New List(Of Double)(3) From {0, 0, 1}
                    worldCoordinateSystem2.Location = New Models.Ifc4.IfcCartesianPoint(model)
                    worldCoordinateSystem2.Location.Coordinates = New List(Of Double)(3) From {0, 0, 0}
                    worldCoordinateSystem2.RefDirection = New Models.Ifc4.IfcDirection(model)
                    worldCoordinateSystem2.RefDirection.DirectionRatios = New List(Of Double)(3) From {1, 0, 0}

                    planRepresentationContextRow.Cells.Add(worldCoordinateSystemColumn.Key, worldCoordinateSystem2.Row.Reference)
                End If

                planRepresentationContext = planRepresentationContextRow
            End If

            'checks the identifiers of the existing subcontexts, corrects them where needed and links the subcontexts to the model or plan context
            For Each subContextRow As Row In geometricRepresentationSubContextTable.Rows
                ' Known identifiers are rewritten to their standard casing, for example "BODY"
                ' becomes "Body", and the parent context is set. If two subcontexts share an
                ' identifier, both are kept and linked, but the ByRef output ends up holding the
                ' later one.
                Dim stringIdentifier As String = String.Empty

                If subContextRow.Helper.TryGetString(Name.ContextIdentifier, stringIdentifier) Then

                    If stringIdentifier.Equals("Annotation", StringComparison.OrdinalIgnoreCase) Then

                        ' Annotation is the only identifier placed under the Plan context; every
                        ' other recognised identifier goes under Model.
                        If stringIdentifier <> "Annotation" Then subContextRow.Cells.Add(subContextIdentifierColumn.Key, "Annotation")

                        annotationIdentifier = True
                        annotationSubContextRow = subContextRow
                        subContextRow.Cells.Add(parentContextColumn.Key, planRepresentationContext.Reference)
                    ElseIf stringIdentifier.Equals("Box", StringComparison.OrdinalIgnoreCase) Then

                        If stringIdentifier <> "Box" Then subContextRow.Cells.Add(subContextIdentifierColumn.Key, "Box")

                        boxIdentifier = True
                        boxSubContextRow = subContextRow
                        subContextRow.Cells.Add(parentContextColumn.Key, modelRepresentationContext.Reference)
                    ElseIf stringIdentifier.Equals("Axis", StringComparison.OrdinalIgnoreCase) Then

                        If stringIdentifier <> "Axis" Then subContextRow.Cells.Add(subContextIdentifierColumn.Key, "Axis")

                        axisIdentifier = True
                        axisSubContextRow = subContextRow
                        subContextRow.Cells.Add(parentContextColumn.Key, modelRepresentationContext.Reference)
                    ElseIf stringIdentifier.Equals("Footprint", StringComparison.OrdinalIgnoreCase) Then

                        If stringIdentifier <> "Footprint" Then subContextRow.Cells.Add(subContextIdentifierColumn.Key, "Footprint")

                        footprintIdentifier = True
                        footprintSubContextRow = subContextRow
                        subContextRow.Cells.Add(parentContextColumn.Key, modelRepresentationContext.Reference)
                    ElseIf stringIdentifier.Equals("Profile", StringComparison.OrdinalIgnoreCase) Then

                        If stringIdentifier <> "Profile" Then subContextRow.Cells.Add(subContextIdentifierColumn.Key, "Profile")

                        profileIdentifier = True
                        profileSubContextRow = subContextRow
                        subContextRow.Cells.Add(parentContextColumn.Key, modelRepresentationContext.Reference)
                    ElseIf stringIdentifier.Equals("Body", StringComparison.OrdinalIgnoreCase) Then

                        If stringIdentifier <> "Body" Then subContextRow.Cells.Add(subContextIdentifierColumn.Key, "Body")

                        bodyIdentifier = True
                        bodySubContextRow = subContextRow
                        subContextRow.Cells.Add(parentContextColumn.Key, modelRepresentationContext.Reference)
                    Else
                        ' Subcontexts with an unrecognised identifier, or with none, are removed
                        ' at the end, after their representations have been reassigned.
                        subContextsToDelete.Add(subContextRow)
                    End If
                Else
                    subContextsToDelete.Add(subContextRow)
                End If
            Next

            If Not annotationIdentifier Then
                Dim targetScaleExists As Boolean = False
                Dim annotationRow As Row = Nothing

                ' A created Annotation subcontext copies the first TargetScale found on any
                ' subcontext already in the table, including ones queued for removal, or uses 1.0.
                For Each existingSubContextRow As Row In geometricRepresentationSubContextTable.Rows
                    If Not targetScaleExists AndAlso existingSubContextRow.Helper.TryGetDoubleValue(targetScaleColumn.Key, doubleTargetScale) Then
                        targetScaleExists = True
                        Exit For
                    End If
                Next

                annotationRow = geometricRepresentationSubContextTable.Rows.Add()
                annotationRow.Cells.Add(subContextIdentifierColumn.Key, "Annotation")
                annotationRow.Cells.Add(subContextTypeColumn.Key, "Plan")

                If targetScaleExists Then
                    annotationRow.Cells.Add(targetScaleColumn.Key, CType(doubleTargetScale, CellValueBase))
                Else
                    annotationRow.Cells.Add(targetScaleColumn.Key, 1.0)
                End If

                annotationRow.Cells.Add(targetViewColumn.Key, "PLAN_VIEW")
                annotationRow.Cells.Add(parentContextColumn.Key, planRepresentationContext.Reference)

                annotationSubContextRow = annotationRow
            End If

            ' Missing Box, Axis, Footprint, Profile and Body subcontexts are created in the same
            ' way: context type Model, target view MODEL_VIEW and the Model context as parent.
            If Not boxIdentifier Then
                Dim boxRow As Row = Nothing
                boxRow = geometricRepresentationSubContextTable.Rows.Add()
                boxRow.Cells.Add(subContextIdentifierColumn.Key, "Box")
                boxRow.Cells.Add(subContextTypeColumn.Key, "Model")
                boxRow.Cells.Add(targetViewColumn.Key, "MODEL_VIEW")
                boxRow.Cells.Add(parentContextColumn.Key, modelRepresentationContext.Reference)

                boxSubContextRow = boxRow
            End If

            If Not axisIdentifier Then
                Dim axisRow As Row = Nothing
                axisRow = geometricRepresentationSubContextTable.Rows.Add()
                axisRow.Cells.Add(subContextIdentifierColumn.Key, "Axis")
                axisRow.Cells.Add(subContextTypeColumn.Key, "Model")
                axisRow.Cells.Add(targetViewColumn.Key, "MODEL_VIEW")
                axisRow.Cells.Add(parentContextColumn.Key, modelRepresentationContext.Reference)

                axisSubContextRow = axisRow
            End If

            If Not footprintIdentifier Then
                Dim footprintRow As Row = Nothing
                footprintRow = geometricRepresentationSubContextTable.Rows.Add()
                footprintRow.Cells.Add(subContextIdentifierColumn.Key, "Footprint")
                footprintRow.Cells.Add(subContextTypeColumn.Key, "Model")
                footprintRow.Cells.Add(targetViewColumn.Key, "MODEL_VIEW")
                footprintRow.Cells.Add(parentContextColumn.Key, modelRepresentationContext.Reference)

                footprintSubContextRow = footprintRow
            End If

            If Not profileIdentifier Then
                Dim profileRow As Row = Nothing
                profileRow = geometricRepresentationSubContextTable.Rows.Add()
                profileRow.Cells.Add(subContextIdentifierColumn.Key, "Profile")
                profileRow.Cells.Add(subContextTypeColumn.Key, "Model")
                profileRow.Cells.Add(targetViewColumn.Key, "MODEL_VIEW")
                profileRow.Cells.Add(parentContextColumn.Key, modelRepresentationContext.Reference)

                profileSubContextRow = profileRow
            End If

            If Not bodyIdentifier Then
                Dim bodyRow As Row = Nothing
                bodyRow = geometricRepresentationSubContextTable.Rows.Add()
                bodyRow.Cells.Add(subContextIdentifierColumn.Key, "Body")
                bodyRow.Cells.Add(subContextTypeColumn.Key, "Model")
                bodyRow.Cells.Add(targetViewColumn.Key, "MODEL_VIEW")
                bodyRow.Cells.Add(parentContextColumn.Key, modelRepresentationContext.Reference)

                bodySubContextRow = bodyRow
            End If

            ' The project's RepresentationContexts is set to exactly the Model and Plan contexts,
            ' in that order, so it no longer references the contexts removed below.
            Dim ifcProjectRepresentationContexts As New ReferenceValueList()

            Dim geometricRepresentationContextReferenceColumn As ColumnBase = Nothing
            ifcProjectRepresentationContexts.Add(modelRepresentationContext.Reference)
            ifcProjectRepresentationContexts.Add(planRepresentationContext.Reference)
            geometricRepresentationContextReferenceColumn = projectRow.Table.Columns(Name.RepresentationContexts)
            projectRow.Cells.Add(geometricRepresentationContextReferenceColumn.Key, ifcProjectRepresentationContexts)

            'At this point we have all the geometric representation contexts and subcontexts created for the model.

            'linking the representations of all the contexts to the matching subcontexts
            Dim representationRowCollection As RowCollection = Nothing

            ' Every remaining context row, including the new ones, passes the rows it reaches
            ' through IfcGeometricRepresentationSubContexts to the fixer, which points each
            ' matching representation at the subcontext with the same name.
            For Each geometricRepresentationContextRow As Row In geometricRepresentationContextTable.Rows
                If geometricRepresentationContextRow.Helper.TryGetReferencedRows(Name.IfcGeometricRepresentationSubContexts, representationRowCollection) Then FixSubContextReferencesForContextOverrides(representationRowCollection, bodySubContextRow, boxSubContextRow, profileSubContextRow, axisSubContextRow, footprintSubContextRow, annotationSubContextRow)
            Next

            ' Contexts of other types are deleted only after this relinking, so the rows that
            ' depend on them have already been moved.
            For Each otherContext As Row In otherRepresentationContextRows
                geometricRepresentationContextTable.Rows.Remove(otherContext.Key)
            Next

            ' Each discarded subcontext has its representations reassigned by identifier before
            ' the row itself is removed. Representations whose identifier matches none of the six
            ' names are left as they are.
            For Each subContext As Row In subContextsToDelete
                If subContext.Helper.TryGetReferencedRows(Name.IfcGeometricRepresentationSubContexts, representationRowCollection) Then FixSubContextReferencesForContextOverrides(representationRowCollection, bodySubContextRow, boxSubContextRow, profileSubContextRow, axisSubContextRow, footprintSubContextRow, annotationSubContextRow)

                geometricRepresentationSubContextTable.Rows.Remove(subContext.Key)
            Next

        End Sub

        ''' <summary>
        ''' Sets ContextOfItems of each representation to the subcontext that matches its
        ''' identifier, ignoring case. Representations whose table has no ContextOfItems column,
        ''' whose identifier cannot be read, or whose identifier is another name such as Facetation
        ''' are left unchanged.
        ''' </summary>
        Private Shared Sub FixSubContextReferencesForContextOverrides(ByVal representationRowCollection As RowCollection, ByVal bodySubContextRow As Row, ByVal boxSubContextRow As Row, ByVal profileSubContextRow As Row, ByVal axisSubContextRow As Row, ByVal footprintSubContextRow As Row, ByVal annotationSubContextRow As Row)
            ' identifier is reused across iterations and overwritten by each successful read.
            Dim identifier As String = Nothing

            Dim contextOfItemsColumn As ColumnBase = Nothing

            For Each representation As Row In representationRowCollection

                If representation.Table.TryGetColumn(Name.ContextOfItems, contextOfItemsColumn) AndAlso representation.Helper.TryGetString(Name.RepresentationIdentifier, identifier) Then

                    If identifier.Equals("Body", StringComparison.OrdinalIgnoreCase) Then
                        representation.Cells.Add(contextOfItemsColumn.Key, bodySubContextRow.Reference)
                    ElseIf identifier.Equals("Box", StringComparison.OrdinalIgnoreCase) Then
                        representation.Cells.Add(contextOfItemsColumn.Key, boxSubContextRow.Reference)
                    ElseIf identifier.Equals("Profile", StringComparison.OrdinalIgnoreCase) Then
                        representation.Cells.Add(contextOfItemsColumn.Key, profileSubContextRow.Reference)
                    ElseIf identifier.Equals("Axis", StringComparison.OrdinalIgnoreCase) Then
                        representation.Cells.Add(contextOfItemsColumn.Key, axisSubContextRow.Reference)
                    ElseIf identifier.Equals("Footprint", StringComparison.OrdinalIgnoreCase) Then
                        representation.Cells.Add(contextOfItemsColumn.Key, footprintSubContextRow.Reference)
                    ElseIf identifier.Equals("Annotation", StringComparison.OrdinalIgnoreCase) Then
                        representation.Cells.Add(contextOfItemsColumn.Key, annotationSubContextRow.Reference)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Looks for a Model context and a Plan context, with fallbacks, without changing the
        ''' model. It returns False only when no Model context can be found and the context table is
        ''' empty. Otherwise it returns True, and planGeometryContext may be Nothing.
        ''' </summary>
        Public Shared Function TryFindModelAndPlanGeometryContext(ByVal model As Model, ByRef modelGeometryContext As Row, ByRef planGeometryContext As Row) As Boolean
            Dim geometricRepresentationContextTable As Table = Nothing
            Dim geometricRepresentationSubContextTable As Table = Nothing
            geometricRepresentationContextTable = model.Tables(TableName.IfcGeometricRepresentationContext)
            geometricRepresentationSubContextTable = model.Tables(TableName.IfcGeometricRepresentationSubContext)

            Dim modelRepresentationContextExists As Boolean = False
            Dim planRepresentationContextExists As Boolean = False
            Dim modelRepresentationContext As Row = Nothing
            Dim planRepresentationContext As Row = Nothing

            For Each geometricRepresentationContextRow As Row In geometricRepresentationContextTable.Rows
                Dim stringContextType As String = String.Empty

                If geometricRepresentationContextRow.Helper.TryGetString(Name.ContextType, stringContextType) Then

                    ' Comparing through ToLower ignores case, and a later row of the same type
                    ' replaces an earlier one.
                    If stringContextType.ToLower() = "model" Then
                        modelRepresentationContextExists = True
                        modelRepresentationContext = geometricRepresentationContextRow
                    ElseIf stringContextType.ToLower() = "plan" Then
                        planRepresentationContextExists = True
                        planRepresentationContext = geometricRepresentationContextRow
                    End If
                End If
            Next

            If Not modelRepresentationContextExists Then

                For Each geometricRepresentationSubContextRow As Row In geometricRepresentationSubContextTable.Rows
                    Dim stringIdentifier As String = String.Empty

                    If geometricRepresentationSubContextRow.Helper.TryGetString(Name.ContextIdentifier, stringIdentifier) Then

                        ' Without a context typed Model, the parent of a subcontext with one of
                        ' these identifiers stands in for it. Example: no context is typed Model,
                        ' but a subcontext "Facetation" has ParentContext row C, so C is used. The
                        ' last qualifying subcontext wins.
                        If stringIdentifier.ToLower() = "model" OrElse stringIdentifier.ToLower() = "facetation" OrElse stringIdentifier.ToLower() = "csg" OrElse stringIdentifier.ToLower() = "clipping" OrElse stringIdentifier.ToLower() = "calculated" Then
                            Dim parentContextRow As Row = Nothing

                            If geometricRepresentationSubContextRow.Helper.TryGetReferencedRow(Name.ParentContext, parentContextRow) Then
                                modelRepresentationContextExists = True
                                modelRepresentationContext = parentContextRow
                            End If
                        End If
                    End If
                Next
            End If

            If Not planRepresentationContextExists Then

                For Each geometricRepresentationSubContextRow As Row In geometricRepresentationSubContextTable.Rows
                    Dim stringIdentifier As String = String.Empty

                    ' The Plan fallback takes the parent of any subcontext whose identifier
                    ' contains "view" anywhere, in any case.
                    If geometricRepresentationSubContextRow.Helper.TryGetString(Name.ContextIdentifier, stringIdentifier) AndAlso stringIdentifier.ToLower().Contains("view") Then
                        Dim parentContextRow As Row = Nothing

                        If geometricRepresentationSubContextRow.Helper.TryGetReferencedRow(Name.ParentContext, parentContextRow) Then
                            planRepresentationContextExists = True
                            planRepresentationContext = parentContextRow
                        End If
                    End If
                Next
            End If

            If Not modelRepresentationContextExists Then

                ' As a last resort the first context row in the table is used as the Model
                ' context, whatever its type.
                If geometricRepresentationContextTable.Rows.Count > 0 Then
                    modelRepresentationContext = geometricRepresentationContextTable.Rows.First()
                Else
                    Return False
                End If
            End If

            ' Both outputs are assigned only on this path. planGeometryContext stays Nothing if no
            ' Plan context and no view subcontext with a parent was found.
            modelGeometryContext = modelRepresentationContext
            planGeometryContext = planRepresentationContext
            Return True
        End Function

    End Class

End Namespace
