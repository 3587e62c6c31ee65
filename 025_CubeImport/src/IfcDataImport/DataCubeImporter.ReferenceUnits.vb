' Sets the model's reference length unit from data in the IFC engine. It walks each instance in an
' entity extent, follows that instance's unit-assignment attribute and scans the unit aggregate,
' reading each unit's type, name and prefix as ANSI strings. The first unit whose type and name
' match a resource-defined case gives a LengthUnit, which is added to _model as reference 3D
' geometry, and the method returns at once. If nothing matches, a warning is reported and an
' Unknown unit is added, so each completed call adds exactly one reference geometry. The partial
' class also declares the progress-reporting members of IWithProgressReporting.
Imports Belritro.simplebim.Developer.Core.Application
Imports Belritro.simplebim.Developer.Core.Progress
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.RunTime
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.Math
Imports Belritro.simplebim.Developer.Core.Math.Objects
Imports Belritro.simplebim.Developer.Core.Units
Imports Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex

Imports Belritro.simplebim.Developer.Core.Libraries
Imports Belritro.simplebim.Developer.Core.Libraries.IFC2x3

Imports CubeImport

Namespace IfcDataImport
    Partial Friend Class DataCubeImporter
        Implements IWithProgressReporting

        ' ############################################################################################################
        ' Private fields:

#Region "IWithProgressReporting implementation"


        Public Event TaskStepsCompleted As IWithProgressReporting.TaskStepsCompletedEventHandler Implements IWithProgressReporting.TaskStepsCompleted
        Public Event ProgressSectionCompleted As IWithProgressReporting.ProgressSectionCompletedEventHandler Implements IWithProgressReporting.ProgressSectionCompleted
        Public Event ProgressSectionStarted As IWithProgressReporting.ProgressSectionStartedEventHandler Implements IWithProgressReporting.ProgressSectionStarted
        Public Event ProgressInfoChanged As IWithProgressReporting.ProgressInfoChangedEventHandler Implements IWithProgressReporting.ProgressInfoChanged

        Public ReadOnly Property ProgressSections As ProgressStepCollection Implements IWithProgressReporting.ProgressSections
            Get
                Return Nothing
            End Get
        End Property

#End Region

        ' ############################################################################################################
        ' Private methods:
        Private Sub BuildReferenceUnits()
            ' lUnitGroup holds the chosen LengthUnit. Every Long below is a handle or pointer
            ' returned by the IFC engine, and 0 means the engine returned nothing.
            Dim lUnitGroup As LengthUnit
            Dim dceUnit As Long
            Dim lngProjects As Long
            Dim lngProject As Long
            Dim lngUnitAssignment As Long
            Dim lngUnits As Long
            Dim lngValuePointer As Long
            Dim lngCount As Long
            Dim lngUnitCount As Long
            Dim lngIndex As Long
            Dim lngUnitIndex As Long
            Dim strUnitType As String
            Dim strUnitName As String
            Dim strPrefix As String
            Dim tblFirstEntity As Table
            Dim tblSecondEntity As Table
            Dim tblThirdEntity As Table

            tblFirstEntity = _model.Tables.Item(Identities.GetEntityIdentityKey(StringResources.StringResources.GetString(42786)))
            tblSecondEntity = _model.Tables.Item(Identities.GetEntityIdentityKey(StringResources.StringResources.GetString(42810)))
            tblThirdEntity = _model.Tables.Item(Identities.GetEntityIdentityKey(StringResources.StringResources.GetString(42832)))

            ' The extent is requested by name, using the upper-cased resource text.
            ' sdaiGetMemberCount gives its size, so an empty extent skips straight to the fallback
            ' at the end.
            lngProjects = IfcEngine.sdaiGetEntityExtentBN(_modelHandle, StringResources.StringResources.GetString(42880).ToUpper())
            lngCount = IfcEngine.sdaiGetMemberCount(lngProjects)

            If lngCount > 0 Then
                lngIndex = 0
                While lngIndex < lngCount
                    ' This resets the handle before each fetch. If engiGetAggrElement writes
                    ' nothing, the value stays 0 and the element is skipped, so the previous
                    ' iteration's handle is not reused.
                    lngProject = 0
                    IfcEngine.engiGetAggrElement(lngProjects, lngIndex, IfcEngine.sdaiINSTANCE, lngProject)
                    If lngProject <> 0 Then
                        ' The unit assignment is an instance-valued attribute of the project. A
                        ' value of 0 skips this project and moves on to the next one.
                        IfcEngine.sdaiGetAttrBN(lngProject, StringResources.StringResources.GetString(42904), IfcEngine.sdaiINSTANCE, lngUnitAssignment)
                        If lngUnitAssignment <> 0 Then
                            ' The units are read as an aggregate. A count of 0 leaves the inner
                            ' loop unentered, and the outer loop goes on to the next project.
                            IfcEngine.sdaiGetAttrBN(lngUnitAssignment, StringResources.StringResources.GetString(42936), IfcEngine.sdaiAGGR, lngUnits)
                            lngUnitCount = IfcEngine.sdaiGetMemberCount(lngUnits)
                            If lngUnitCount > 0 Then
                                lngUnitIndex = 0
                                While lngUnitIndex < lngUnitCount
                                    ' Like the project handle, the unit handle is reset so that a
                                    ' failed element read is detected as 0.
                                    dceUnit = 0
                                    IfcEngine.engiGetAggrElement(lngUnits, lngUnitIndex, IfcEngine.sdaiINSTANCE, dceUnit)
                                    If dceUnit <> 0 Then
                                        ' The three strings are cleared for each unit, so values
                                        ' from an earlier unit cannot leak into this one's
                                        ' comparisons.
                                        strUnitType = String.Empty
                                        strUnitName = String.Empty
                                        strPrefix = String.Empty

                                        ' A string attribute comes back as a pointer to ANSI text,
                                        ' which ReadAnsiPointer turns into a .NET string. The
                                        ' pointer is then zeroed before the next read.
                                        IfcEngine.sdaiGetAttrBN(dceUnit, StringResources.StringResources.GetString(42950), sdaiSTRING, lngValuePointer)
                                        strUnitType = ClassificationWriter.ReadAnsiPointer(lngValuePointer)
                                        lngValuePointer = 0

                                        ' The value is upper-cased before the comparison. It can
                                        ' only match if the resource text is itself upper case.
                                        ' Units of any other type fall through to the next unit.
                                        If strUnitType.ToUpper() = StringResources.StringResources.GetString(42970) Then
                                            IfcEngine.sdaiGetAttrBN(dceUnit, StringResources.StringResources.GetString(42998), sdaiSTRING, lngValuePointer)
                                            strUnitName = ClassificationWriter.ReadAnsiPointer(lngValuePointer)
                                            lngValuePointer = 0

                                            ' One name case goes on to read a prefix, and three
                                            ' cases map directly to Inch, Foot and Yard. A name
                                            ' matching none of them leaves the loop scanning the
                                            ' remaining units.
                                            Select Case strUnitName.ToUpper()
                                                Case StringResources.StringResources.GetString(43010)
                                                    IfcEngine.sdaiGetAttrBN(dceUnit, StringResources.StringResources.GetString(43028), sdaiSTRING, lngValuePointer)
                                                    strPrefix = ClassificationWriter.ReadAnsiPointer(lngValuePointer)
                                                    lngValuePointer = 0

                                                    ' Two prefix values select Centimetre or Millimetre,
                                                    ' and any other prefix text selects Metre. For
                                                    ' example, take units [other type, matching type and
                                                    ' name with the Millimetre prefix, anything]. The
                                                    ' first is skipped, the second adds a Millimetre
                                                    ' reference and exits, and the third is never read.
                                                    Select Case strPrefix.ToUpper()
                                                        Case StringResources.StringResources.GetString(43044)
                                                            lUnitGroup = New LengthUnit(DimensionalUnitName.Centimetre)
                                                            _model.AddNewReferenceGeometry3D(lUnitGroup, _useExtendedIds)
                                                            ' The first matching unit wins. The Exit Sub leaves
                                                            ' the remaining units and projects unread and also
                                                            ' skips the fallback below.
                                                            Exit Sub
                                                        Case StringResources.StringResources.GetString(43062)
                                                            lUnitGroup = New LengthUnit(DimensionalUnitName.Millimetre)
                                                            _model.AddNewReferenceGeometry3D(lUnitGroup, _useExtendedIds)
                                                            Exit Sub
                                                        Case Else
                                                            lUnitGroup = New LengthUnit(DimensionalUnitName.Metre)
                                                            _model.AddNewReferenceGeometry3D(lUnitGroup, _useExtendedIds)
                                                            Exit Sub
                                                    End Select
                                                Case StringResources.StringResources.GetString(43080)
                                                    lUnitGroup = New LengthUnit(DimensionalUnitName.Inch)
                                                    _model.AddNewReferenceGeometry3D(lUnitGroup, _useExtendedIds)
                                                    Exit Sub
                                                Case StringResources.StringResources.GetString(43092)
                                                    lUnitGroup = New LengthUnit(DimensionalUnitName.Foot)
                                                    _model.AddNewReferenceGeometry3D(lUnitGroup, _useExtendedIds)
                                                    Exit Sub
                                                Case StringResources.StringResources.GetString(43104)
                                                    lUnitGroup = New LengthUnit(DimensionalUnitName.Yard)
                                                    _model.AddNewReferenceGeometry3D(lUnitGroup, _useExtendedIds)
                                                    Exit Sub
                                            End Select
                                        End If
                                    End If
                                    ' This is reached only when the current unit produced no
                                    ' match.
                                    lngUnitIndex += 1
                                End While
                            End If
                        End If
                    End If
                    ' The next project is scanned only after all units of the current one failed
                    ' to match.
                    lngIndex += 1
                End While
            End If

            ' This is reached when there are no instances, no unit assignment, no units, or no
            ' matching unit. Adding an Unknown unit still gives the model a reference geometry
            ' after the warning.
            ReportWarning(StringResources.StringResources.GetString(43116))
            lUnitGroup = New LengthUnit(DimensionalUnitName.Unknown)
            _model.AddNewReferenceGeometry3D(lUnitGroup, _useExtendedIds)

        End Sub

    End Class
End Namespace
