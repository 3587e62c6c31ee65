Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Commands
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Libraries.DC.Models.Classification
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports System.Drawing

Partial Public Class TemplateEngine

    ''' <summary>
    ''' Queues transformation commands for every actor linked to the row but runs none of them. The
    ''' target matrix is the left operand and the actor's current matrix the right one. The
    ''' dictionary works as a visited set: only its keys are checked, and the stored False is a
    ''' marker only. Without it, an actor shared by two rows would get two commands, and the
    ''' transform would be composed twice.
    ''' </summary>
    Private Shared Sub AddActorTransformationCommands(ByVal p_rCommands As List(Of ModelCommandBase), ByVal p_rModel As DataCube.DataModel.Model, ByVal p_sMatrix As Matrix4, ByVal p_rEditedActors As Dictionary(Of DataCube.ReferenceGeometry.Actor3D, Boolean), ByVal p_rRow As DataModel.Row)

        Dim _actors As List(Of Actor3D) = Nothing

        ' If the row has no actors, nothing is queued and the dictionary is left unchanged.
        If DataModel.Helpers.ActorHelper.TryGetActors(p_rRow, p_rRow.Model, True, _actors) Then
            For Each _actor As Actor3D In _actors

                '#### Check of de actor3D in de dictionary zit
                If p_rEditedActors.ContainsKey(_actor) = False Then

                    '#### neem de huidige translate matrix van de actor. Converteer deze naar matrix4
                    Dim _actorMatrix4 As New Matrix4(_actor.TransformationMatrix)
                    '#### transformeer de actor met de doelmatrix enn de actor matrix
                    Dim _transformed As Matrix4 = p_sMatrix * _actorMatrix4

                    ' Get hands over the raw element array of the composed matrix. The command
                    ' also takes the model that it will later change.
                    Dim _SetActor3DTransformationMatrix As New SetActor3DTransformationMatrix(_actor, _transformed.Get, p_rModel)
                    p_rCommands.Add(_SetActor3DTransformationMatrix)

                    ' The actor is recorded only after its command is queued, so any later row in
                    ' the same batch that reaches this actor skips it.
                    p_rEditedActors.Add(_actor, False)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Move And Rotate the world coordinate systems of the project
    ''' </summary>
    Private Sub MoveAndRotateWorldCoordinateSystems(ByVal pTemplateItem As TemplateItem.MoveAndRotate, ByVal pCommands As List(Of ModelCommandBase), ByVal pModel As DataCube.DataModel.Model, ByVal pUnitsByType As Dictionary(Of Belritro.Simplebim.Developer.Core.Units.UnitType, Belritro.Simplebim.Developer.Core.Units.UnitDefinitionBase))

        Dim _TableProject, _TableGeometricRepresentationContext As DataModel.Table
        Dim _rowPlacement As DataModel.Row

        '#### project geometry context
        Dim _identityProjectIdentification = pModel.Cube.Identities("IFC4:IfcContext.RepresentationContexts")
        ' The cube identities are looked up by their IFC4 attribute keys. The table columns are
        ' then resolved through each identity's Key, not by a column name.
        Dim _identityWorldCoordinateSystem = pModel.Cube.Identities("IFC4:IfcGeometricRepresentationContext.WorldCoordinateSystem")

        '#### get table
        _TableProject = pModel.Tables("IFC4:IfcProject")
        _TableGeometricRepresentationContext = pModel.Tables("IFC4:IfcGeometricRepresentationContext")
        '#### get column by identity
        Dim _columnProjectIdentification As DataModel.ColumnBase = _TableProject.Columns(_identityProjectIdentification.Key)
        Dim _columnWorldCoordinateSystem As DataModel.ColumnBase = _TableGeometricRepresentationContext.Columns(_identityWorldCoordinateSystem.Key)

        ' The traversal goes from each IfcProject row, through the rows in its
        ' RepresentationContexts reference list, to the single WorldCoordinateSystem row of each
        ' context.
        For Each _rowProject As DataModel.Row In _TableProject.Rows
            Dim _rowsContext As Query.RowCollection = Nothing
            If _rowProject.Helper.TryGetReferencedRows(_columnProjectIdentification.Key, _rowsContext) Then
                For Each _rowContext As DataModel.Row In _rowsContext
                    Dim _rowWorldCoordinateSystem As DataModel.Row = Nothing
                    ' The table check keeps only IfcGeometricRepresentationContext rows, because
                    ' the WorldCoordinateSystem column is taken from that table alone.
                    If _rowContext.Table Is _TableGeometricRepresentationContext AndAlso _rowContext.Helper.TryGetReferencedRow(_columnWorldCoordinateSystem.Key, _rowWorldCoordinateSystem) Then
                        ' TryGetReferencedRow succeeded, so the source placement is not Nothing
                        ' and a new placement row comes back. The old placement row and its point
                        ' and direction rows are left as they were.
                        _rowPlacement = CreateMovedAndRotatedPlacement(_rowWorldCoordinateSystem, pTemplateItem, pModel, pUnitsByType)
                        ' Only the context's reference is redirected to the new
                        ' IfcAxis2Placement3D row. Each context reached gets its own new
                        ' placement, even when two contexts shared the old one.
                        _rowContext.Cells.Add(_columnWorldCoordinateSystem.Key, _rowPlacement.Reference)
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Creates a moved and rotated IfcAxis2Placement3D row from an existing placement row
    ''' </summary>
    Private Function CreateMovedAndRotatedPlacement(ByVal pRowPlacement As DataModel.Row, ByVal pTemplateItem As TemplateItem.MoveAndRotate, ByVal pModel As DataCube.DataModel.Model, ByVal pUnitsByType As Dictionary(Of Belritro.Simplebim.Developer.Core.Units.UnitType, Belritro.Simplebim.Developer.Core.Units.UnitDefinitionBase)) As DataModel.Row

        '#### return payload
        Dim _Result As DataModel.Row

        ' Reads the source placement's Location coordinates and RefDirection ratios. It then
        ' builds a new IfcCartesianPoint row when the item moves, or reuses the current point row
        ' when it does not. It builds new RefDirection and Axis IfcDirection rows when the item
        ' rotates, or reuses the current ones when it does not. Finally it links all of these from
        ' a new IfcAxis2Placement3D row, and returns Nothing when the source placement is Nothing.
        Dim _tableAxis2Placement3D, _tableCartesianPoint, _tableDirection As DataModel.Table
        Dim _listRefDirectionRatiosCurrent As DataModel.CellValues.DoubleValueList = Nothing
        Dim _listRefDirectionRatios, _listAxisRatios As DataModel.CellValues.DoubleValueList
        Dim _cellLocationCartesianPoint, _cellCoordinates, _cellRefDirection, _cellAxis, _cellDirectionRatios As DataModel.Cell
        Dim _rowCartesianPointCurrent As DataModel.Row = Nothing
        Dim _rowCartesianPoint As DataModel.Row
        Dim _rowDirectionCurrent As DataModel.Row = Nothing
        Dim _rowDirection As DataModel.Row = Nothing
        Dim _rowDirectionAxisCurrent As DataModel.Row = Nothing
        Dim _rowDirectionAxis As DataModel.Row = Nothing
        Dim _listCoordinatesCurrent As DataModel.CellValues.MeasureValueList = Nothing

        Dim _identityObjectPlacement = pModel.Cube.Identities("IFC4:IfcProduct.ObjectPlacement")

        '#### local placement
        Dim _identityLocalPlacement = pModel.Cube.Identities("IFC4:IfcLocalPlacement.RelativePlacement")
        Dim _identityLocationCartesianPoint = pModel.Cube.Identities("IFC4:IfcPlacement.Location")
        Dim _identityCoordinates = pModel.Cube.Identities("IFC4:IfcCartesianPoint.Coordinates")
        ' _identityAxis holds the RefDirection identity, which is the local X direction.
        ' _identityAxis2 holds the Axis identity, which is the local Z direction.
        Dim _identityAxis = pModel.Cube.Identities("IFC4:IfcAxis2Placement3D.RefDirection")
        Dim _identityDirectionRatios = pModel.Cube.Identities("IFC4:IfcDirection.DirectionRatios")
        Dim _identityAxis2 = pModel.Cube.Identities("IFC4:IfcAxis2Placement3D.Axis")

        '#### Make sure the proper cube tables exist.
        Dim _tableLocalPlacement = pModel.Tables("IFC4:IfcLocalPlacement")
        _tableAxis2Placement3D = pModel.Tables("IFC4:IfcAxis2Placement3D")
        _tableCartesianPoint = pModel.Tables("IFC4:IfcCartesianPoint")
        _tableDirection = pModel.Tables("IFC4:IfcDirection")

        '#### get columns from table
        Dim _columnRelativePlacement As DataModel.ColumnBase = _tableLocalPlacement.Columns(_identityLocalPlacement.Key)
        Dim _columnLocation As DataModel.ColumnBase = _tableAxis2Placement3D.Columns(_identityLocationCartesianPoint.Key)
        Dim _columnRefDirection As DataModel.ColumnBase = _tableAxis2Placement3D.Columns(_identityAxis.Key)
        Dim _columnAxis As DataModel.ColumnBase = _tableAxis2Placement3D.Columns(_identityAxis2.Key)
        ' The coordinates column is later handed to GetUnitConvertedValue, so offsets here are
        ' converted against that column. GetMoveAndRotateMatrix converts against the reference
        ' geometry length unit instead.
        Dim _columnCoordinates As DataModel.ColumnBase = _tableCartesianPoint.Columns(_identityCoordinates.Key)
        Dim _columnDirectionRatios As DataModel.ColumnBase = _tableDirection.Columns(_identityDirectionRatios.Key)

        Dim _listCoordinates As DataModel.CellValues.MeasureValueList
        ' Axes that the item does not set keep the Double default of 0.
        Dim _locationMoveResolvedX As Double
        Dim _locationMoveResolvedY As Double
        Dim _locationMoveResolvedZ As Double

        If pRowPlacement IsNot Nothing Then
            _listCoordinatesCurrent = Nothing

            '#### current location of the placement
            _cellLocationCartesianPoint = pRowPlacement.Cells(_identityLocationCartesianPoint.Key)
            ' The current coordinates are filled only when Location holds a reference that
            ' resolves to a row whose Coordinates cell has a value. In every other case
            ' _listCoordinatesCurrent stays Nothing.
            If _cellLocationCartesianPoint.Status = DataModel.CellStatus.HasValue AndAlso DirectCast(_cellLocationCartesianPoint.Value, DataModel.CellValues.ReferenceValue).TryGetRow(pModel, _rowCartesianPointCurrent) Then
                '# if cartesian point exist, get cell coordinates
                _cellCoordinates = _rowCartesianPointCurrent.Cells(_identityCoordinates.Key)
                If _cellCoordinates.Status = DataModel.CellStatus.HasValue Then
                    _listCoordinatesCurrent = DirectCast(_cellCoordinates.Value, DataModel.CellValues.MeasureValueList)
                End If
            End If

            '#### current reference direction of the placement
            _cellRefDirection = pRowPlacement.Cells(_identityAxis.Key)
            ' The current RefDirection ratios are read only in relative rotation mode, where they
            ' supply the existing heading.
            If _cellRefDirection.Status = DataModel.CellStatus.HasValue AndAlso DirectCast(_cellRefDirection.Value, DataModel.CellValues.ReferenceValue).TryGetRow(pModel, _rowDirectionCurrent) Then
                _cellDirectionRatios = _rowDirectionCurrent.Cells(_identityDirectionRatios.Key)
                If _cellDirectionRatios.Status = DataModel.CellStatus.HasValue Then
                    _listRefDirectionRatiosCurrent = DirectCast(_cellDirectionRatios.Value, DataModel.CellValues.DoubleValueList)
                End If
            End If

            '#### current axis of the placement
            _cellAxis = pRowPlacement.Cells(_identityAxis2.Key)
            If _cellAxis.Status = DataModel.CellStatus.HasValue AndAlso DirectCast(_cellAxis.Value, DataModel.CellValues.ReferenceValue).TryGetRow(pModel, _rowDirectionAxisCurrent) Then
                _cellDirectionRatios = _rowDirectionAxisCurrent.Cells(_identityDirectionRatios.Key)
                If _cellDirectionRatios.Status = DataModel.CellStatus.HasValue Then
                    Dim _listAxisRatiosCurrent As DataModel.CellValues.DoubleValueList = DirectCast(_cellDirectionRatios.Value, DataModel.CellValues.DoubleValueList)
                End If
            End If

            ' Each resolved template offset is converted into the unit tied to the coordinates
            ' column. The Nullable is unwrapped with .Value right away.
            If pTemplateItem.HasX Then _locationMoveResolvedX = GetUnitConvertedValue(New Nullable(Of Double)(pTemplateItem.XResolved), _columnCoordinates, pUnitsByType).Value
            If pTemplateItem.HasY Then _locationMoveResolvedY = GetUnitConvertedValue(New Nullable(Of Double)(pTemplateItem.YResolved), _columnCoordinates, pUnitsByType).Value
            If pTemplateItem.HasZ Then _locationMoveResolvedZ = GetUnitConvertedValue(New Nullable(Of Double)(pTemplateItem.ZResolved), _columnCoordinates, pUnitsByType).Value

            If pTemplateItem.HasMove() Then
                _rowCartesianPoint = _tableCartesianPoint.Rows.Add()
                '## coordinates
                _listCoordinates = New DataModel.CellValues.MeasureValueList
                ' In absolute mode a given axis replaces the current value. In relative mode a
                ' given axis is added to it, and unset axes are always copied. Example with
                ' current point (10, 20, 5) and only X = 3: absolute gives (3, 20, 5), relative
                ' gives (13, 20, 5).
                If pTemplateItem.AbsoluteResolved Then
                    '## absolute coordinates
                    If pTemplateItem.HasX Then
                        _listCoordinates.AddItem(_locationMoveResolvedX)
                    Else
                        ' Precondition: whenever an axis is unset, or in relative mode, the
                        ' current point must exist and hold at least three coordinates, read in
                        ' the order 0 = X, 1 = Y, 2 = Z.
                        _listCoordinates.AddItem(_listCoordinatesCurrent.Items(0).Value)
                    End If
                    If pTemplateItem.HasY Then
                        _listCoordinates.AddItem(_locationMoveResolvedY)
                    Else
                        _listCoordinates.AddItem(_listCoordinatesCurrent.Items(1).Value)
                    End If
                    If pTemplateItem.HasZ Then
                        _listCoordinates.AddItem(_locationMoveResolvedZ)
                    Else
                        _listCoordinates.AddItem(_listCoordinatesCurrent.Items(2).Value)
                    End If
                Else
                    '## relative coordinates
                    If pTemplateItem.HasX Then
                        _listCoordinates.AddItem(_locationMoveResolvedX + _listCoordinatesCurrent.Items(0).Value)
                    Else
                        _listCoordinates.AddItem(_listCoordinatesCurrent.Items(0).Value)
                    End If
                    If pTemplateItem.HasY Then
                        _listCoordinates.AddItem(_locationMoveResolvedY + _listCoordinatesCurrent.Items(1).Value)
                    Else
                        _listCoordinates.AddItem(_listCoordinatesCurrent.Items(1).Value)
                    End If
                    If pTemplateItem.HasZ Then
                        _listCoordinates.AddItem(_locationMoveResolvedZ + _listCoordinatesCurrent.Items(2).Value)
                    Else
                        _listCoordinates.AddItem(_listCoordinatesCurrent.Items(2).Value)
                    End If
                End If
                ' The new point row holds only the coordinates list. It is referenced from the new
                ' placement below, while the current point row is never edited.
                _rowCartesianPoint.Cells.Add(_columnCoordinates.Key, _listCoordinates)
            Else
                ' With no move, the existing point row is shared by the old and the new placement.
                _rowCartesianPoint = _rowCartesianPointCurrent
            End If

            ' Two new direction rows are created, one for RefDirection and one for Axis, so
            ' existing direction rows that other placements may reference are not changed.
            If pTemplateItem.HasRotation Then
                '## set rows
                _rowDirection = _tableDirection.Rows.Add()
                _rowDirectionAxis = _tableDirection.Rows.Add()

                ' The new RefDirection is (cos θ, sin θ, 0) for θ = RotationResolved in degrees,
                ' and the new Axis is always (0, 0, 1). Rotation therefore happens only about the
                ' vertical axis, and any tilt of the old axis is replaced. Example: θ = 90 gives a
                ' RefDirection of about (0, 1, 0).
                _listRefDirectionRatios = New DataModel.CellValues.DoubleValueList
                _listAxisRatios = New DataModel.CellValues.DoubleValueList
                ' In relative mode the existing heading is added to the item. RefDirection is
                ' projected onto XY and normalised, the four exact axis directions map to 0, 90,
                ' 180 and 270, and other directions use atan(y/|x|), mirrored to 180 minus that
                ' angle when x is negative. Example: (-1, 1) normalises to (-0.707, 0.707), atan
                ' gives 45, and the heading is 135.
                If Not pTemplateItem.AbsoluteResolved Then
                    Dim _ifcAxis2Placement3DResolvedX As Double = 0.0
                    Dim _ifcAxis2Placement3DResolvedY As Double = 0.0
                    Dim _rotationAtTemp As Double = 0.0
                    If _listRefDirectionRatiosCurrent IsNot Nothing Then
                        _ifcAxis2Placement3DResolvedX = _listRefDirectionRatiosCurrent.Items(0)
                        _ifcAxis2Placement3DResolvedY = _listRefDirectionRatiosCurrent.Items(1)
                        Dim _vector As Vector3 = New Vector3(_ifcAxis2Placement3DResolvedX, _ifcAxis2Placement3DResolvedY, 0.0).Norm
                        _ifcAxis2Placement3DResolvedX = _vector.mX
                        _ifcAxis2Placement3DResolvedY = _vector.mY
                        If (_ifcAxis2Placement3DResolvedX = 0.0 AndAlso _ifcAxis2Placement3DResolvedY = 1.0) Then
                            _rotationAtTemp = 90.0
                        ElseIf (_ifcAxis2Placement3DResolvedX = 0.0 AndAlso _ifcAxis2Placement3DResolvedY = -1.0) Then
                            _rotationAtTemp = 270.0
                        ElseIf (_ifcAxis2Placement3DResolvedX = 1.0 AndAlso _ifcAxis2Placement3DResolvedY = 0.0) Then
                            _rotationAtTemp = 0.0
                        ElseIf (_ifcAxis2Placement3DResolvedX = -1.0 AndAlso _ifcAxis2Placement3DResolvedY = 0.0) Then
                            _rotationAtTemp = 180.0
                        Else
                            Dim _hoek As Double = 0.0
                            ' Dividing by |x| limits atan to -90..90. The mirror for negative x
                            ' then covers the left half-plane, so (-1, -1) gives 180 - (-45) =
                            ' 225.
                            _hoek = System.Math.Atan(_ifcAxis2Placement3DResolvedY / System.Math.Abs(_ifcAxis2Placement3DResolvedX))
                            If _ifcAxis2Placement3DResolvedX < 0.0 Then
                                _hoek = System.Math.PI - _hoek
                            End If
                            _rotationAtTemp = Matrix4.Rad2deg(_hoek)
                        End If
                        ' AddRotation changes the template item itself before RotationResolved is
                        ' read below. When no current RefDirection is found, nothing is added.
                        pTemplateItem.AddRotation(_rotationAtTemp)
                    End If
                End If
                '## reference direction
                _listRefDirectionRatios.AddItem(System.Math.Cos(Matrix4.Deg2rad(pTemplateItem.RotationResolved)))
                _listRefDirectionRatios.AddItem(System.Math.Sin(Matrix4.Deg2rad(pTemplateItem.RotationResolved)))
                _listRefDirectionRatios.AddItem(0.0)
                _rowDirection.Cells.Add(_columnDirectionRatios.Key, _listRefDirectionRatios)
                '## axis
                _listAxisRatios.AddItem(0.0)
                _listAxisRatios.AddItem(0.0)
                _listAxisRatios.AddItem(1.0)
                _rowDirectionAxis.Cells.Add(_columnDirectionRatios.Key, _listAxisRatios)
            Else
                ' Without rotation the existing direction rows are reused. They are Nothing when
                ' the source placement had no RefDirection or Axis, and then the guards below
                ' leave those cells empty, which IFC reads as the default directions.
                _rowDirection = _rowDirectionCurrent
                _rowDirectionAxis = _rowDirectionAxisCurrent
            End If

            '## placement row reference
            Dim _rowAxis2Placement3D As DataModel.Row = _tableAxis2Placement3D.Rows.Add()
            ' A new IfcAxis2Placement3D row is added even when the item neither moves nor rotates.
            ' In that case it points at the same point and direction rows as the source.
            _rowAxis2Placement3D.Cells.Add(_columnLocation.Key, _rowCartesianPoint.Reference)
            If _rowDirection IsNot Nothing Then _rowAxis2Placement3D.Cells.Add(_columnRefDirection.Key, _rowDirection.Reference)
            If _rowDirectionAxis IsNot Nothing Then _rowAxis2Placement3D.Cells.Add(_columnAxis.Key, _rowDirectionAxis.Reference)

            _Result = _rowAxis2Placement3D
        Else
            _Result = Nothing
        End If

        Return _Result
    End Function

    ''' <summary>
    ''' Move And Rotate Element
    ''' </summary>
    Private Function GetMoveAndRotateMatrix(ByVal pActorMatrix4 As Matrix4, pTemplateItem As TemplateItem.MoveAndRotate, pModel As DataCube.DataModel.Model, pUnitsByType As Dictionary(Of Belritro.Simplebim.Developer.Core.Units.UnitType, Belritro.Simplebim.Developer.Core.Units.UnitDefinitionBase)) As Matrix4
        ' result 
        Dim _Result As Matrix4
        '#matrix
        Dim _matrixMove As New Matrix4

        '# unit length used in project
        Dim _lengthUnit As Belritro.Simplebim.Developer.Core.Units.UnitDefinitionBase
        ' Builds a transformation matrix from the template item, using the actor's current matrix
        ' as the reference. Elements 12, 13 and 14 hold the translation. Elements 0-2, 4-6 and
        ' 8-10 hold the X, Y and Z axis vectors. Offsets are converted into the length unit of the
        ' model's reference geometry. A Nothing actor matrix returns Nothing.
        _lengthUnit = pModel.ReferenceGeometry3D.LengthUnit

        '# get data needed
        Dim _locationMoveResolvedX As Double
        Dim _locationMoveResolvedY As Double
        Dim _locationMoveResolvedZ As Double

        If pActorMatrix4 IsNot Nothing Then
            If pTemplateItem.HasX Then _locationMoveResolvedX = GetUnitConvertedValue(New Nullable(Of Double)(pTemplateItem.XResolved), _lengthUnit, pUnitsByType).Value
            If pTemplateItem.HasY Then _locationMoveResolvedY = GetUnitConvertedValue(New Nullable(Of Double)(pTemplateItem.YResolved), _lengthUnit, pUnitsByType).Value
            If pTemplateItem.HasZ Then _locationMoveResolvedZ = GetUnitConvertedValue(New Nullable(Of Double)(pTemplateItem.ZResolved), _lengthUnit, pUnitsByType).Value

            If pTemplateItem.HasMove() Then
                ' In absolute mode the translation is the target minus the actor's current
                ' translation, so composing it with the actor's matrix reaches the target.
                ' Example: actor X = 12 and target X = 20 give 8. In relative mode the offset is
                ' used as is. Unset axes leave those elements as the new matrix has them.
                If pTemplateItem.AbsoluteResolved Then

                    If pTemplateItem.HasX Then
                        _matrixMove.Get()(12) = _locationMoveResolvedX - pActorMatrix4.Get()(12)
                    End If
                    If pTemplateItem.HasY Then
                        _matrixMove.Get()(13) = _locationMoveResolvedY - pActorMatrix4.Get()(13)
                    End If
                    If pTemplateItem.HasZ Then
                        _matrixMove.Get()(14) = _locationMoveResolvedZ - pActorMatrix4.Get()(14)
                    End If
                Else
                    If pTemplateItem.HasX Then
                        _matrixMove.Get()(12) = _locationMoveResolvedX
                    End If
                    If pTemplateItem.HasY Then
                        _matrixMove.Get()(13) = _locationMoveResolvedY
                    End If
                    If pTemplateItem.HasZ Then
                        _matrixMove.Get()(14) = _locationMoveResolvedZ
                    End If

                End If
            End If

            '# add rotation
            If pTemplateItem.HasRotation Then
                Dim _ifcAxis2Placement3DResolvedX As Double
                Dim _ifcAxis2Placement3DResolvedY As Double
                Dim _ifcAxis2Placement3DResolvedZ As Vector3
                Dim _ifcAxis2Placement3DResolvedVector As Vector3
                ' In absolute mode the actor's current heading is taken from matrix elements 0 and
                ' 1 and added to the item with the same angle rule as
                ' CreateMovedAndRotatedPlacement. RotationResolvedChange is then used. In relative
                ' mode RotationResolved is used directly and no heading is read.
                If pTemplateItem.AbsoluteResolved Then
                    Dim _rotationAtTemp As Double
                    _ifcAxis2Placement3DResolvedX = pActorMatrix4.Get()(0)
                    _ifcAxis2Placement3DResolvedY = pActorMatrix4.Get()(1)

                    Dim _vector As Vector3 = New Vector3(_ifcAxis2Placement3DResolvedX, _ifcAxis2Placement3DResolvedY, 0.0)
                    _vector = _vector.Norm
                    _ifcAxis2Placement3DResolvedX = _vector.mX
                    _ifcAxis2Placement3DResolvedY = _vector.mY
                    If (_ifcAxis2Placement3DResolvedX = 0.0 AndAlso _ifcAxis2Placement3DResolvedY = 1.0) Then
                        _rotationAtTemp = 90.0
                    ElseIf (_ifcAxis2Placement3DResolvedX = 0.0 AndAlso _ifcAxis2Placement3DResolvedY = -1.0) Then
                        _rotationAtTemp = 270.0
                    ElseIf (_ifcAxis2Placement3DResolvedX = 1.0 AndAlso _ifcAxis2Placement3DResolvedY = 0.0) Then
                        _rotationAtTemp = 0.0
                    ElseIf (_ifcAxis2Placement3DResolvedX = -1.0 AndAlso _ifcAxis2Placement3DResolvedY = 0.0) Then
                        _rotationAtTemp = 180.0
                    Else
                        Dim _hoek As Double = 0
                        _hoek = System.Math.Atan(_ifcAxis2Placement3DResolvedY / System.Math.Abs(_ifcAxis2Placement3DResolvedX))
                        If _ifcAxis2Placement3DResolvedX < 0.0 Then
                            _hoek = System.Math.PI - _hoek
                        End If
                        _rotationAtTemp = Matrix4.Rad2deg(_hoek)
                    End If
                    pTemplateItem.AddRotation(_rotationAtTemp)
                End If
                If pTemplateItem.AbsoluteResolved Then
                    '## Add rotation (if already exists)
                    _ifcAxis2Placement3DResolvedVector = New Vector3(System.Math.Cos(Matrix4.Deg2rad(pTemplateItem.RotationResolvedChange)), System.Math.Sin(Matrix4.Deg2rad(pTemplateItem.RotationResolvedChange)), 0.0)
                Else
                    _ifcAxis2Placement3DResolvedVector = New Vector3(System.Math.Cos(Matrix4.Deg2rad(pTemplateItem.RotationResolved)), System.Math.Sin(Matrix4.Deg2rad(pTemplateItem.RotationResolved)), 0.0)
                End If
                ' The Y axis is Z × X. Example: for 90 degrees, X = (0, 1, 0), and (0, 0, 1) × (0,
                ' 1, 0) = (-1, 0, 0). Zeroing elements 2, 8 and 9 and setting element 10 to 1
                ' keeps the rotation about the vertical axis only.
                _ifcAxis2Placement3DResolvedZ = New Vector3(0, 0, 1).Cross(_ifcAxis2Placement3DResolvedVector)
                _matrixMove.Get()(0) = _ifcAxis2Placement3DResolvedVector.mX
                _matrixMove.Get()(1) = _ifcAxis2Placement3DResolvedVector.mY
                _matrixMove.Get()(2) = 0.0
                _matrixMove.Get()(4) = _ifcAxis2Placement3DResolvedZ.mX
                _matrixMove.Get()(5) = _ifcAxis2Placement3DResolvedZ.mY
                _matrixMove.Get()(6) = _ifcAxis2Placement3DResolvedZ.mZ
                _matrixMove.Get()(8) = 0.0
                _matrixMove.Get()(9) = 0.0
                _matrixMove.Get()(10) = 1.0

            End If

            ' For a pivot rotation, the X, Y and Z offsets are reused as the pivot coordinates.
            ' The matrix first shifts by the negative offset, then applies only GetRotationMatrix
            ' of the matrix built above, then shifts back. Any translation set earlier in the
            ' matrix is not carried over.
            If pTemplateItem.RotateAroundPivotPoint Then
                Dim _matrixPivotPointBackwards As New Matrix4
                Dim _matrixPivotPointForward As New Matrix4
                _matrixPivotPointBackwards.Get()(12) = -1 * _locationMoveResolvedX
                _matrixPivotPointBackwards.Get()(13) = -1 * _locationMoveResolvedY
                _matrixPivotPointBackwards.Get()(14) = -1 * _locationMoveResolvedZ
                _matrixPivotPointForward.Get()(12) = _locationMoveResolvedX
                _matrixPivotPointForward.Get()(13) = _locationMoveResolvedY
                _matrixPivotPointForward.Get()(14) = _locationMoveResolvedZ
                Dim _result2 As Matrix4 = _matrixPivotPointForward * _matrixMove.GetRotationMatrix * _matrixPivotPointBackwards
                _result2.Normalize()
                _matrixMove = _result2
            End If
            _Result = _matrixMove
        Else
            _Result = Nothing
        End If

        Return _Result
    End Function

    ''' <summary>
    ''' Runs every valid BuiltInTemplate item whose resolved sequence equals the given one, in item
    ''' order. Each tool is found by name or GUID, and the template parameters and run markers are
    ''' copied into its configuration if it has one. The tool is then applied with model events
    ''' suspended, and the model is reloaded or view events resumed to match what the tool reports
    ''' it changed. An error in one item is reported and the loop moves on; the report group is
    ''' always closed in Finally.
    ''' </summary>
    Private Sub ApplyToolsOfSequence(ByVal pBuildInTemplateSequences As BuiltInTemplateSequence, ByVal pModelView As DataCube.DataModelView.ModelView)

        Dim _tool As DataCube.Layers.ITemplateModule = Nothing

        Application.StartReportGroup(String.Format("Applying template - Tools / {0}", pBuildInTemplateSequences.ToString))

        Try

            For Each _itemBase As TemplateItem.TemplateItemBase In GetValidTemplateItems(Of TemplateItem.BuiltInTemplate)()

                Dim _template As TemplateItem.BuiltInTemplate = CType(_itemBase, TemplateItem.BuiltInTemplate)

                ' Items of other sequences are skipped here, so each sequence is run by its own
                ' call.
                If _template.SequenceResolved = pBuildInTemplateSequences Then

                    Try
                        If Not Common.Tools.TryGetToolByNameOrGuid(_template.NameOrGuid, _tool) Then
                            Application.ReportError(String.Format("Applying template - Tools - '{0}' failed because the tool was not found", _template.NameOrGuid))
                        Else

                            Application.Progress.Info = String.Format("Applying tool: {0}", _tool.Name)

                            ' Only tools that expose a module configuration receive parameters. An
                            ' empty parameter list leaves the tool's configuration as it was,
                            ' apart from the two markers added next.
                            If TypeOf _tool Is IWithModuleConfiguration Then
                                '# check if template parameters are set
                                If _template.Parameters.Count > 0 Then
                                    _template.ParametersAsModuleConfiguration.Copy(CType(_tool, IWithModuleConfiguration).Configuration)
                                End If
                                ' for used identifying running tool from template from Tools
                                CType(_tool, IWithModuleConfiguration).Configuration.Add("CALL_NAME", _template.NameOrGuid)
                                CType(_tool, IWithModuleConfiguration).Configuration.Add("RUN_FROM_TEMPLATE")
                            End If

                            Application.ReportInformation(String.Format("Applying template - Tools - {0}", _tool.Name))

                            Try
                                ' Turn off model events.  Modules can re-activate them.
                                pModelView.Model.SuspendEvents(False)
                                ' Events are suspended right before Apply and resumed right after
                                ' it. The inner Catch resumes them as well, so a failing tool does
                                ' not leave the model suspended for the next tool.
                                _tool.Apply(pModelView)
                                ' Re-activate the events for model reviewing
                                pModelView.Model.ResumeEvents()
                                '# Refresh DocumentWindows
                                If _tool.ModelChanged Then
                                    ' A model change triggers a full reload, which is told whether
                                    ' reference geometry also changed. If only the view changed,
                                    ' its events are resumed. If neither changed, nothing is
                                    ' refreshed.
                                    pModelView.ReloadModel(True, _tool.ReferenceGeometryChanged, False)
                                ElseIf _tool.ModelViewChanged Then
                                    pModelView.ResumeEvents(True)
                                End If
                            Catch OneToolException As Exception
                                Application.ReportError(String.Format("Applying template - Tools - {0} failed with the following message: {1}", _tool.Name, OneToolException.Message))
                                ' Re-activate the events for model reviewing
                                pModelView.Model.ResumeEvents()
                            End Try
                        End If
                    Catch ex As Exception
                        ' This catch covers failures in the lookup and configuration steps before
                        ' the tool runs, and names the template entry because the tool may be
                        ' unknown.
                        Application.ReportError(String.Format("Applying template - Tools - {0} failed with the following message: {1}", _template.NameOrGuid, ex.Message))
                    End Try


                End If
            Next
        Catch ex As Exception
            Application.ReportError(String.Format("Applying template - Tools - {0} failed with the following message: {1}", pBuildInTemplateSequences.ToString, ex.Message))
        Finally
            Application.EndReportGroup()
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when at least one not-yet-handled AddClassificationSystem item was written. It
    ''' scans all of m_Items, not only the valid items. Events are suspended only if the caller had
    ''' not already suspended them, and resumed only in that case, so a caller's suspension stays in
    ''' place.
    ''' </summary>
    Private Function ApplyClassificationSystems(ByVal pModelView As DataCube.DataModelView.ModelView) As Boolean
        ' result
        Dim _applied As Boolean

        Dim _dcClassification As ClassificationSystems
        Dim _suspendedEvents As Boolean

        If pModelView.Model.IsSuspendedEvents Then
            _suspendedEvents = True
        Else
            _suspendedEvents = False
            pModelView.Model.SuspendEvents(False)
        End If

        ' Make sure the right datacube tables are present in the datacube.
        Belritro.Simplebim.Developer.Core.Libraries.DC.Classifications.AddGroupCategoryClassification(pModelView.Model)

        ' Se up classifications helper  
        _dcClassification = New Belritro.Simplebim.Developer.Core.Libraries.DC.Models.Classification.ClassificationSystems(pModelView.Model)

        ' Items of any other type are ignored, and each handled item is skipped.
        For Each _item As TemplateItem.TemplateItemBase In Me.m_Items
            If TypeOf _item Is TemplateItem.AddClassificationSystem Then
                Dim _classificationSystem As TemplateItem.AddClassificationSystem = CType(_item, TemplateItem.AddClassificationSystem)
                If Not _classificationSystem.IsAlreadyHandled Then

                    '# apply classificationSystem to modelView
                    _applied = True
                    ' Systems are matched by name, so two template items with the same name write
                    ' to one system, and the later item's fields overwrite the earlier ones.
                    Dim _dcClassificationSystem As ClassificationSystem = _dcClassification.GetOrAddClassificationSystem(_classificationSystem.Name)
                    _dcClassificationSystem.Description = _classificationSystem.Description

                    _dcClassificationSystem.Source = _classificationSystem.Source
                    _dcClassificationSystem.Edition = _classificationSystem.Edition

                    _dcClassificationSystem.EditionDate = _classificationSystem.EditionDate
                    _dcClassificationSystem.Location = _classificationSystem.Location

                    '## Toegevoegd voor referenties die van een vorige template kunnen komen.
                    _dcClassificationSystem.ReferenceTokens = _classificationSystem.ReferenceTokens

                    ' The system is added to the model view only after all of its fields are set,
                    ' and before its child items, so children always find their parent present.
                    _dcClassificationSystem.AddToModelView(pModelView)

                    ' Only the child items of this template entry are written. Items already in
                    ' the system that the template does not list are left alone.
                    AddSubClassifications(_dcClassificationSystem, _classificationSystem.ChildItems, pModelView, _dcClassification)

                End If
            End If
        Next

        ' Resuming only what this call suspended keeps an outer suspension intact.
        If Not _suspendedEvents Then
            pModelView.Model.ResumeEvents()
        End If

        Return _applied
    End Function


    ''' <summary>
    ''' Writes a classification item tree depth first. Each child is found or added under its parent
    ''' by Identification and Name, its fields are overwritten, and it is added to the model view
    ''' before its own children are processed. An empty child list ends the recursion, so the depth
    ''' equals the depth of the template tree.
    ''' </summary>
    Private Sub AddSubClassifications(ByVal pClassification As Belritro.Simplebim.Developer.Core.Libraries.DC.Models.Classification.ClassificationBase, ByVal pChildItemsAsAddClassificationSystemItem As List(Of TemplateItem.AddClassificationSystemItem), ByVal pModelView As DataCube.DataModelView.ModelView, ByVal pClassificationSystems As Belritro.Simplebim.Developer.Core.Libraries.DC.Models.Classification.ClassificationSystems)

        Dim _dcItem As Belritro.Simplebim.Developer.Core.Libraries.DC.Models.Classification.ClassificationItem
        For Each _item As TemplateItem.AddClassificationSystemItem In pChildItemsAsAddClassificationSystemItem

            ' search identification  
            _dcItem = pClassificationSystems.GetOrAddClassificationItem(pClassification, _item.Identification, _item.Name)

            _dcItem.Description = _item.Description

            _dcItem.Location = _item.Location
            _dcItem.Sort = _item.Sort

            _dcItem.AddToModelView(pModelView)
            AddSubClassifications(_dcItem, _item.ChildItems, pModelView, pClassificationSystems)

        Next

    End Sub


End Class
