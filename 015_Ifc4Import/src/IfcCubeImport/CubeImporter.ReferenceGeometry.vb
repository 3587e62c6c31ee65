' Establishes the model's reference geometry and its length unit from the IFCPROJECT unit
' assignment, then derives a coordinate offset from the placement of the first suitable geometric
' instance, and reports import progress through the IWithProgressReporting events.
' ImportReferenceGeometry must run before TryImportReferenceGeometry, because the latter returns
' False while _model.ReferenceGeometry is Nothing and otherwise passes the stored length unit to
' ProcessClassifiedTables, which scans instances in classified tables and hands each placement to
' TrySetOffsets. StampRowsWithTimestamp fills missing integer stamps in one table with a value
' cached in _batchSize. The progress helpers keep their counters in ByRef arguments owned by the
' caller, so a reporting loop must pass the same variables on every call.
Option Strict On
Option Explicit On
Imports Belritro.GeometryServices
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex
Imports Belritro.simplebim.Developer.Core.Progress
Imports Belritro.simplebim.Developer.Core.Units
Imports IfcInterop

Namespace IfcCubeImport
    Partial Friend Class CubeImporter
        Implements IWithProgressReporting

        ''' <summary>
        ''' Stamp value written by StampRowsWithTimestamp; zero means it has not been computed yet,
        ''' and once set it is reused, so every row stamped by this importer instance gets the same
        ''' value.
        ''' </summary>
        Private _batchSize As Integer

        ''' <summary>
        ''' Raised with a formatted progress line by ReportSectionProgress, ReportStepProgress and
        ''' ReportRemainingTime.
        ''' </summary>
        Public Event ProgressInfoChanged As IWithProgressReporting.ProgressInfoChangedEventHandler _
            Implements IWithProgressReporting.ProgressInfoChanged

        Public Event ProgressSectionCompleted As IWithProgressReporting.ProgressSectionCompletedEventHandler _
            Implements IWithProgressReporting.ProgressSectionCompleted

        Public Event ProgressSectionStarted As IWithProgressReporting.ProgressSectionStartedEventHandler _
            Implements IWithProgressReporting.ProgressSectionStarted

        ''' <summary>
        ''' Raised by ReportRemainingTime with a step count of 1 each time its coarse step counter
        ''' advances.
        ''' </summary>
        Public Event TaskStepsCompleted As IWithProgressReporting.TaskStepsCompletedEventHandler _
            Implements IWithProgressReporting.TaskStepsCompleted

        ''' <summary>
        ''' Reads the length unit of the model and adds the reference geometry
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub ImportReferenceGeometry()
            Dim entityIndex As Long
            Dim unitIndex As Long
            Dim count As Long
            Dim unitCount As Long
            Dim entityExtent As Long
            Dim unitInstance As Long
            Dim unitAssignment As Long
            Dim nameAttribute As String
            Dim prefixAttribute As String
            Dim unitsAggregate As Long
            Dim unitsAttribute As String
            Dim unitsInContextAttribute As String
            Dim unitTypeAttribute As String
            Dim valuePointer As Long
            Dim entityInstance As Long
            Dim unitName As String
            Dim unitPrefix As String
            Dim unitType As String
            Dim upperName As String
            Dim upperPrefix As String
            Dim unit As LengthUnit

            ' The attribute names start empty and are filled from the string table below, before
            ' the IFCPROJECT instances are walked.
            unitsInContextAttribute = String.Empty
            unitsAttribute = String.Empty
            unitTypeAttribute = String.Empty
            nameAttribute = String.Empty
            prefixAttribute = String.Empty

            Dim placesTable As Table
            placesTable = _model.Tables.Item("places")
            Dim planePlacementsTable As Table
            planePlacementsTable = _model.Tables.Item("planeplacements")
            Dim axisPlacementsTable As Table
            axisPlacementsTable = _model.Tables.Item("axisplacements")
            ' The project extent is the only source of units here; if it holds no instances, the
            ' loop is skipped and the unknown-unit fallback at the end runs.
            entityExtent = IfcEngine.sdaiGetEntityExtentBN(_modelHandle, "IFCPROJECT")

            unitsInContextAttribute = FeatureFlags.StringLookup.GetString(43114)
            unitsAttribute = FeatureFlags.StringLookup.GetString(43146)
            unitTypeAttribute = FeatureFlags.StringLookup.GetString(43160)
            nameAttribute = FeatureFlags.StringLookup.GetString(43180)
            prefixAttribute = FeatureFlags.StringLookup.GetString(43192)
            count = IfcEngine.sdaiGetMemberCount(entityExtent)
            If count > 0 Then
                entityIndex = 0
                While entityIndex < count
                    entityInstance = 0
                    ' A zero handle from the aggregate is skipped rather than treated as an error,
                    ' and the index still advances.
                    IfcEngine.engiGetAggrElement(entityExtent, entityIndex, IfcEngine.sdaiINSTANCE, entityInstance)
                    If entityInstance <> 0 Then
                        ' The unit assignment is read from each project instance in turn; a
                        ' project without one adds nothing, and the search moves on to the next
                        ' project.
                        IfcEngine.sdaiGetAttrBN(entityInstance, unitsInContextAttribute, IfcEngine.sdaiINSTANCE, unitAssignment)
                        If unitAssignment <> 0 Then
                            IfcEngine.sdaiGetAttrBN(unitAssignment, unitsAttribute, IfcEngine.sdaiAGGR, unitsAggregate)
                            ' Each unit in the assignment is tested in order, and the first one
                            ' that matches a known length unit wins, because every match adds the
                            ' reference geometry and returns at once.
                            unitCount = IfcEngine.sdaiGetMemberCount(unitsAggregate)
                            If unitCount > 0 Then
                                unitIndex = 0
                                While unitIndex < unitCount
                                    unitInstance = 0
                                    IfcEngine.engiGetAggrElement(unitsAggregate, unitIndex, IfcEngine.sdaiINSTANCE, unitInstance)
                                    If unitInstance <> 0 Then
                                        unitType = String.Empty
                                        unitName = String.Empty
                                        unitPrefix = String.Empty
                                        ' The unit type is read first; units whose type does not
                                        ' equal the looked-up string, compared case-insensitively,
                                        ' are passed over without reading their name or prefix.
                                        IfcEngine.sdaiGetAttrBN(unitInstance, unitTypeAttribute, IfcEngine.sdaiSTRING, valuePointer)
                                        If valuePointer <> 0 Then
                                            unitType = IfcEngineInterop.PointerToAnsiString(valuePointer)
                                            ' valuePointer is reset after each conversion, so a
                                            ' later check of valuePointer = 0 cannot see the
                                            ' previous string's address.
                                            valuePointer = 0
                                            If Not String.IsNullOrEmpty(unitType) AndAlso
                                                unitType.Equals(FeatureFlags.StringLookup.GetString(43208), StringComparison.OrdinalIgnoreCase) Then
                                                IfcEngine.sdaiGetAttrBN(unitInstance, nameAttribute, IfcEngine.sdaiSTRING, valuePointer)
                                                unitName = IfcEngineInterop.PointerToAnsiString(valuePointer)
                                                valuePointer = 0
                                                ' The name is upper-cased before the equality tests,
                                                ' so the case of the name in the file does not
                                                ' affect which branch is taken.
                                                upperName = unitName.ToUpper()
                                                If upperName = FeatureFlags.StringLookup.GetString(43236) Then
                                                    ' For this name the prefix decides the unit. No
                                                    ' prefix pointer gives Metre; one prefix gives
                                                    ' Millimetre, another gives Centimetre, and any
                                                    ' other non-empty prefix falls back to Metre.
                                                    IfcEngine.sdaiGetAttrBN(unitInstance, prefixAttribute, IfcEngine.sdaiSTRING, valuePointer)
                                                    If valuePointer = 0 Then
                                                        unit = New LengthUnit(DimensionalUnitName.Metre)
                                                        _model.AddNewReferenceGeometry3D(unit, _options.GetLoadNormals())
                                                        Return
                                                    End If
                                                    unitPrefix = IfcEngineInterop.PointerToAnsiString(valuePointer)
                                                    valuePointer = 0
                                                    ' A non-zero pointer that yields an empty prefix
                                                    ' matches none of the branches, so nothing is added
                                                    ' here and the loop goes on to the next unit.
                                                    If Not String.IsNullOrEmpty(unitPrefix) Then
                                                        upperPrefix = unitPrefix.ToUpper()
                                                        If upperPrefix = FeatureFlags.StringLookup.GetString(43254) Then
                                                            unit = New LengthUnit(DimensionalUnitName.Millimetre)
                                                            _model.AddNewReferenceGeometry3D(unit, _options.GetLoadNormals())
                                                            Return
                                                        End If
                                                        If upperPrefix = FeatureFlags.StringLookup.GetString(43272) Then
                                                            unit = New LengthUnit(DimensionalUnitName.Centimetre)
                                                            _model.AddNewReferenceGeometry3D(unit, _options.GetLoadNormals())
                                                            Return
                                                        End If
                                                        unit = New LengthUnit(DimensionalUnitName.Metre)
                                                        _model.AddNewReferenceGeometry3D(unit, _options.GetLoadNormals())
                                                        Return
                                                    End If
                                                ElseIf upperName = FeatureFlags.StringLookup.GetString(43290) Then
                                                    ' The remaining name comparisons select Foot, Inch
                                                    ' or Yard. A name that matches none of them leaves
                                                    ' this unit unused and the scan continues.
                                                    unit = New LengthUnit(DimensionalUnitName.Foot)
                                                    _model.AddNewReferenceGeometry3D(unit, _options.GetLoadNormals())
                                                    Return
                                                ElseIf upperName = FeatureFlags.StringLookup.GetString(43302) Then
                                                    unit = New LengthUnit(DimensionalUnitName.Inch)
                                                    _model.AddNewReferenceGeometry3D(unit, _options.GetLoadNormals())
                                                    Return
                                                ElseIf upperName = FeatureFlags.StringLookup.GetString(43314) Then
                                                    unit = New LengthUnit(DimensionalUnitName.Yard)
                                                    _model.AddNewReferenceGeometry3D(unit, _options.GetLoadNormals())
                                                    Return
                                                End If
                                            End If
                                        End If
                                    End If
                                    ' Reached for every unit that did not return above, including
                                    ' null handles and units of another type.
                                    unitIndex += 1
                                End While
                            End If
                        End If
                    End If
                    entityIndex += 1
                End While
            End If

            ' Reached only when no project and no unit produced a known length unit. The reference
            ' geometry is still created, with an Unknown unit, so later code that requires
            ' _model.ReferenceGeometry can run.
            Belritro.simplebim.Developer.Core.Application.ReportWarning(FeatureFlags.StringLookup.GetString(43326))
            unit = New LengthUnit(DimensionalUnitName.Unknown)
            _model.AddNewReferenceGeometry3D(unit, _options.GetLoadNormals())
        End Sub

        ''' <summary>
        ''' Progress sections of the import
        ''' </summary>
        ''' <remarks></remarks>
        Public ReadOnly Property ProgressSections As ProgressStepCollection _
            Implements IWithProgressReporting.ProgressSections
            Get
                ' A new collection is built on each read, with two steps in a fixed order, so
                ' callers never share or alter a cached instance.
                Dim sections As ProgressStepCollection
                sections = New ProgressStepCollection()
                sections.Add(New ProgressStep(FeatureFlags.StringLookup.GetString(43428)))
                sections.Add(New ProgressStep(FeatureFlags.StringLookup.GetString(43462)))
                Return sections
            End Get
        End Property

        ''' <summary>
        ''' Stamps the rows that have no timestamp value
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub StampRowsWithTimestamp()
            Dim value As IntegerValue
            Dim column As ColumnBase
            Dim missing As Boolean
            Dim table As Table

            value = Nothing
            missing = False
            ' The table and column are fetched by names held in the string table; both lookups
            ' must succeed, or the row loop below is never reached.
            table = _model.Tables.Item(FeatureFlags.StringLookup.GetString(43504))
            column = table.Columns(FeatureFlags.StringLookup.GetString(43548))
            ' The stamp is computed once, as whole seconds since the Unix epoch, and then kept in
            ' _batchSize, so repeated calls reuse the first value instead of taking a new time.
            If _batchSize = 0 Then
                _batchSize = CInt((DateTime.UtcNow - New DateTime(1970, 1, 1, 0, 0, 0)).TotalSeconds)
            End If

            For Each row As Row In table.Rows
                ' missing is reset for each row, so a flag set on one row cannot carry over to the
                ' next.
                missing = False
                ' A row counts as unstamped either when no integer value can be read from it or
                ' when the value is 0. For example, a row holding 0 is stamped, while a row
                ' holding 42 is left unchanged.
                If row.Helper.TryGetIntegerValue(column, value) Then
                    If value.Value = 0 Then
                        missing = True
                    End If
                Else
                    missing = True
                End If
                If missing Then
                    ' The stamp is added under the column's key, which is the same value the read
                    ' above looks up.
                    row.Cells.Add(column.Key, _batchSize)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Reports the progress of a section
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub ReportSectionProgress(ByVal sectionName As String, ByVal count As Integer)
            ' A zero or negative count raises no event, so empty sections stay silent.
            If count > 0 Then
                RaiseEvent ProgressInfoChanged(String.Format(FeatureFlags.StringLookup.GetString(43618),
                                                             sectionName,
                                                             count.ToString(FeatureFlags.StringLookup.GetString(43636))))
            End If
        End Sub

        ''' <summary>
        ''' Reports the progress of a step at every interval
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub ReportStepProgress(ByVal sectionName As String, ByVal total As Integer,
                                       ByRef current As Integer, ByVal interval As Integer)
            ' The caller's counter is advanced on every call, even when nothing is reported, so it
            ' stays an accurate count of processed items.
            current += 1
            ' Only every interval-th call reports. With an interval of 100, calls 100, 200 and 300
            ' raise the event, and the calls in between return here. The interval must be greater
            ' than zero, because integer Mod by zero throws.
            If current Mod interval <> 0 Then Return
            RaiseEvent ProgressInfoChanged(String.Format(FeatureFlags.StringLookup.GetString(43670),
                                                         sectionName,
                                                         current.ToString(FeatureFlags.StringLookup.GetString(43702)),
                                                         total.ToString(FeatureFlags.StringLookup.GetString(43736))))
        End Sub

        ''' <summary>
        ''' Reports the progress of a step and the completed task steps
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub ReportRemainingTime(ByVal sectionName As String, ByVal total As Integer,
                                        ByRef current As Integer, ByVal interval As Integer,
                                        ByRef reportedSteps As Integer)
            Dim steps As Integer

            current += 1
            If current Mod interval <> 0 Then Return
            ' Progress text is raised exactly as in ReportStepProgress, before the coarser
            ' task-step accounting below.
            RaiseEvent ProgressInfoChanged(String.Format(FeatureFlags.StringLookup.GetString(43770),
                                                         sectionName,
                                                         current.ToString(FeatureFlags.StringLookup.GetString(43802)),
                                                         total.ToString(FeatureFlags.StringLookup.GetString(43836))))
            ' Progress is split into about 60 task steps. For example, with total 600 and current
            ' 100, total / 60 is 10, and 100 / 10 gives step 10.
            steps = CInt(Math.Floor(current / (total / 60)))
            ' reportedSteps belongs to the caller and remembers the last step reported, so
            ' TaskStepsCompleted is raised only when the step number grows, never twice for the
            ' same step.
            If reportedSteps >= steps Then Return
            reportedSteps = steps
            ' One step is reported per call, even when the computed step number has moved ahead by
            ' more than one since the last report.
            RaiseEvent TaskStepsCompleted(1)
        End Sub

        ''' <summary>
        ''' Gets the offset of the reference geometry
        ''' </summary>
        ''' <remarks></remarks>
        Private Function TryImportReferenceGeometry(ByRef offsetX As Double,
                                                    ByRef offsetY As Double,
                                                    ByRef offsetZ As Double) As Boolean
            Dim result As Boolean
            Dim unit As LengthUnit

            result = False
            unit = Nothing
            ' Without reference geometry there is no length unit to work with, so the offsets are
            ' left as the caller passed them.
            If _model.ReferenceGeometry Is Nothing Then Return False

            unit = _model.ReferenceGeometry.LengthUnit
            ' The ByRef offsets are written only when ProcessClassifiedTables finds a placement
            ' away from the origin. On False they keep their incoming values.
            If ProcessClassifiedTables(_modelHandle, unit, offsetX, offsetY, offsetZ) Then
                result = True
            Else
                result = False
            End If
            Return result
        End Function

        ''' <summary>
        ''' Gets the offset from the placements of the elements in the classified tables
        ''' </summary>
        ''' <remarks></remarks>
        Private Function ProcessClassifiedTables(ByVal modelHandle As Long,
                                                 ByVal unit As LengthUnit,
                                                 ByRef offsetX As Double,
                                                 ByRef offsetY As Double,
                                                 ByRef offsetZ As Double) As Boolean
            Dim failedAttempts As Long
            Dim instanceIndex As Long
            Dim elementKey As ClassificationKey
            Dim elementHierarchyKey As String
            Dim hierarchyKey As ClassificationKey
            Dim hierarchyName As String
            ' Receives the 16 entries of each instance's derived 4x4 transformation; only the
            ' fourth-row entries m41, m42 and m43 are used, as the x, y and z of the placement.
            Dim m11, m12, m13, m14, m21, m22, m23, m24, m31, m32, m33, m34, m41, m42, m43, m44 As Double
            Dim indexCount As Long
            Dim vertexCount As Long
            Dim extent As Long
            Dim instanceCount As Long
            Dim instance As Long

            instanceCount = 0
            extent = 0
            instanceIndex = 0
            failedAttempts = 0
            vertexCount = 0
            indexCount = 0
            ' Both classification keys are resolved before the no-geometry option is checked, so
            ' the two hierarchy lookups must succeed even when geometry is switched off.
            elementHierarchyKey = Belritro.simplebim.Developer.Core.Libraries.IFC4.Classifications.GetInheritanceHierarchyKey(
                FeatureFlags.StringLookup.GetString(43870))
            elementKey = _model.Cube.Classifications(elementHierarchyKey).Key
            hierarchyName = Belritro.simplebim.Developer.Core.Libraries.IFC4.Classifications.GetInheritanceHierarchyKey(
                FeatureFlags.StringLookup.GetString(43894))
            hierarchyKey = _model.Cube.Classifications(hierarchyName).Key
            ' With geometry switched off no instances are modelled, and the offsets stay
            ' untouched.
            If _options.GetNoGeometry() Then Return False

            For Each table As Table In _model.Tables
                ' A table qualifies when it carries the element classification and is not
                ' excluded, or when it carries the second hierarchy classification whatever
                ' IsExcludedTable says.
                If (table.Classifications.Contains(elementKey) AndAlso Not IsExcludedTable(table)) OrElse
                    table.Classifications.Contains(hierarchyKey) Then
                    instanceCount = 0
                    instanceIndex = 0
                    ' The table name, upper-cased, is used as the entity name for the extent, so
                    ' only tables whose names match entity types yield instances.
                    extent = IfcEngine.sdaiGetEntityExtentBN(_modelHandle, table.Name.ToUpper())
                    instanceCount = IfcEngine.sdaiGetMemberCount(extent)
                    While instanceIndex < instanceCount
                        instance = 0
                        IfcEngine.engiGetAggrElement(extent, instanceIndex, IfcEngine.sdaiINSTANCE, instance)
                        ' The instance is modelled so the engine can report its vertex and index
                        ' counts. Instances with no geometry are skipped and do not count as
                        ' failed attempts.
                        IfcEngine.initializeModellingInstance(_modelHandle, vertexCount, indexCount, 0, instance)
                        If Not (vertexCount <= 0 OrElse indexCount <= 0) Then
                            IfcEngine.getInstanceDerivedTransformationMatrix(modelHandle, instance,
                                                                             m11, m12, m13, m14,
                                                                             m21, m22, m23, m24,
                                                                             m31, m32, m33, m34,
                                                                             m41, m42, m43, m44)
                            ' Memory held by the engine for this model is released after each
                            ' matrix read, before the next instance is modelled.
                            IfcEngineInterop.FreeMemory(_modelHandle)
                            ' The first placement away from the origin ends the whole search
                            ' across all tables.
                            If TrySetOffsets(offsetX, offsetY, offsetZ, m41, m42, m43, unit) Then
                                Return True
                            End If
                            failedAttempts += 1
                            ' failedAttempts runs across all tables, so the search stops after the
                            ' 11th instance with geometry sitting at the origin, even if later
                            ' tables still hold instances.
                            If failedAttempts > 10 Then
                                Return False
                            End If
                        End If
                        instanceIndex += 1
                    End While
                End If
            Next
            ' Reached when no qualifying table had an instance with geometry away from the origin,
            ' or when none had geometry at all.
            Return False
        End Function

        ''' <summary>
        ''' Takes an instance's placement (in the model's length unit) as the offset, unless the
        ''' instance sits at the origin and so tells nothing about the model's position.
        ''' </summary>
        Private Shared Function TrySetOffsets(ByRef offsetX As Double, ByRef offsetY As Double, ByRef offsetZ As Double,
                                              ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal unit As LengthUnit) As Boolean
            ' All three coordinates must be exactly zero to reject a placement; a placement such
            ' as (0, 0, 5) is accepted as the offset.
            If x = 0.0 AndAlso y = 0.0 AndAlso z = 0.0 Then Return False
            offsetX = x
            offsetY = y
            offsetZ = z
            Return True
        End Function

    End Class
End Namespace
