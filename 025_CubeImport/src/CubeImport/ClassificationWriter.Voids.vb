' Reads and rewrites attributes of instances in an IFC engine model through handle-based sdai and
' engi calls, and turns shape data into a Brep3D stored in a table row. TryExportLengthUnit walks
' from a project through its unit assignment to a matching element and rounds that element's real
' value when the model length unit is millimetres. CollectVoidElements gathers instance handles
' from an aggregate into a caller-supplied list, and AssignVoidReferences later writes an instance
' into every handle of that list, so the same list must be passed between them.
' TryFillGeometryCell maps each shape item to a Feature3D by class name and bundles the features
' into one Brep3D. The methods hold no fields; all shared state lives in the engine model behind
' the handles.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Geometry
Imports Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex
Imports Belritro.simplebim.Developer.Core.Units

Namespace CubeImport
    Partial Friend Class ClassificationWriter

        ''' <summary>
        ''' Searches the assigned units for the first element of the wanted class whose real value
        ''' can be read. It rounds that value in place only when the model's length unit name is Millimetre.
        ''' Returns False if either attribute read fails or nothing matches.
        ''' </summary>
        Private Shared Function TryExportLengthUnit(ByVal project As Long, ByRef conversionValue As Double, ByVal encoded As Boolean, ByVal model As Model) As Boolean
            ' Every handle starts at zero because the engine calls fill it through ByRef, and the
            ' checks below treat a zero handle as absent.
            Dim scaleValue As Double = 0.0
            Dim unitAssignment As Long = 0
            Dim units As Long = 0
            Dim unitCount As Long = 0
            Dim elements As Long = 0
            Dim elementCount As Long = 0
            Dim element As Long = 0

            ' The lookup goes from project to the unit assignment instance and then to its
            ' aggregate of units; if either read fails the method returns False with
            ' conversionValue untouched.
            If IfcEngine.sdaiGetAttrBN(project, StringResources.StringResources.GetString(8096), IfcEngine.sdaiINSTANCE, unitAssignment) = 0 Then
                Return False
            End If
            If IfcEngine.sdaiGetAttrBN(unitAssignment, StringResources.StringResources.GetString(8128), IfcEngine.sdaiAGGR, units) = 0 Then
                Return False
            End If

            ' An empty units aggregate gives a count of zero, so the loop does not run and the
            ' method falls through to Return False.
            unitCount = IfcEngine.sdaiGetMemberCount(units)
            For unitIndex As Long = 0 To unitCount - 1
                Dim unit As Long = 0
                ' unit is declared with an initializer inside the loop, so it is zero again on
                ' each pass and a failed element read skips the unit instead of reusing the
                ' previous handle.
                IfcEngine.engiGetAggrElement(units, unitIndex, IfcEngine.sdaiINSTANCE, unit)
                If unit <> 0 Then
                    Dim attributeValue As String = ReadNamedAttribute(unit, StringResources.StringResources.GetString(8162), encoded)
                    ' The attribute is compared only after passing through GetComparableName, and
                    ' an empty or missing value skips the unit without a comparison.
                    If Not String.IsNullOrEmpty(attributeValue) AndAlso GetComparableName(attributeValue) = StringResources.StringResources.GetString(8214) Then
                        ' elements is reused across units and only a successful read replaces it,
                        ' so a unit whose aggregate cannot be read is skipped entirely.
                        If IfcEngine.sdaiGetAttrBN(unit, StringResources.StringResources.GetString(8226), IfcEngine.sdaiAGGR, elements) <> 0 Then
                            elementCount = IfcEngine.sdaiGetMemberCount(elements)
                            For elementIndex As Long = 0 To elementCount - 1
                                element = 0
                                IfcEngine.engiGetAggrElement(elements, elementIndex, IfcEngine.sdaiINSTANCE, element)
                                If element <> 0 Then
                                    ' Both sides are upper-cased before comparing, so the class
                                    ' name matches in any letter case.
                                    Dim className As String = AnsiPointerToString(IfcEngine.engiGetInstanceClassInfo(element))
                                    If className.ToUpper() = StringResources.StringResources.GetString(8240).ToUpper() Then
                                        ' Both values are reset before each read so that a failed
                                        ' read does not leave an earlier element's value behind.
                                        ' conversionValue stays 0.0 unless a value is returned with True.
                                        scaleValue = 0.0
                                        conversionValue = 0.0
                                        If IfcEngine.sdaiGetAttrBN(element, StringResources.StringResources.GetString(8284), IfcEngine.sdaiREAL, scaleValue) <> 0 Then
                                            ' If the unit name is not Millimetre, the loop goes on to the
                                            ' remaining elements and units, and the method can
                                            ' still return False.
                                            If model.ReferenceGeometry.LengthUnit.UnitName = DimensionalUnitName.Millimetre Then
                                                ' Math.Round with zero digits uses banker's rounding
                                                ' by default, so 2.5 becomes 2, 3.5 becomes 4 and
                                                ' 304.8 becomes 305.
                                                scaleValue = Math.Round(scaleValue, 0)
                                                ' The rounded value is written into the element
                                                ' through the address PinObjectAddress2 returns, so
                                                ' the model itself changes, not only the returned
                                                ' conversionValue.
                                                IfcEngine.sdaiPutAttrBN(element, StringResources.StringResources.GetString(8298), IfcEngine.sdaiREAL, PinObjectAddress2(scaleValue))
                                                conversionValue = scaleValue
                                                ' The search stops at the first element that passes
                                                ' every check; later elements and units are not
                                                ' examined.
                                                Return True
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If
            Next

            ' Reached when no element matched, every matching read failed, or the length unit was
            ' not millimetres.
            Return False
        End Function

        ''' <summary>
        ''' value is written only when the read succeeds, so callers should preset it to the value they
        ''' want on failure.
        ''' </summary>
        Private Shared Sub ReadAndClearAttribute(ByVal instance As Long, ByRef value As Long)
            Dim reference As Long = 0
            If IfcEngine.sdaiGetAttrBN(instance, StringResources.StringResources.GetString(8312), IfcEngine.sdaiINSTANCE, reference) <> 0 Then
                value = reference
                ' After it has been copied to value, the reference is cleared by writing a zero
                ' handle.
                IfcEngine.sdaiPutAttrBN(instance, StringResources.StringResources.GetString(8346), IfcEngine.sdaiINSTANCE, 0L)
            End If
        End Sub

        Private Shared Sub SetAttributeValue(ByVal instance As Long, ByVal value As Long)
            ' The value is written as an instance reference without any check, so passing zero
            ' writes a zero handle.
            IfcEngine.sdaiPutAttrBN(instance, StringResources.StringResources.GetString(8380), IfcEngine.sdaiINSTANCE, value)
        End Sub

        Private Shared Sub CollectVoidElements(ByVal instance As Long, ByVal relVoidsElements As IList(Of Long))
            Dim IfcRolesList As Long = 0
            Dim pID As Long
            Dim count As Long = 0
            Dim aggr As Long
            pID = 0
            ' If the aggregate cannot be read, relVoidsElements is left as it was and no element
            ' is touched.
            If IfcEngine.sdaiGetAttrBN(instance, StringResources.StringResources.GetString(8414), IfcEngine.sdaiAGGR, IfcRolesList) <> 0 Then

                count = IfcEngine.sdaiGetMemberCount(IfcRolesList)

                ' pID runs from zero to count - 1 with a manual increment, so the increment at the
                ' end of the body must stay or the loop never ends.
                While pID < count
                    Dim elementID As Long = 0

                    ' Element type sdaiINSTANCE reads an instance handle and sdaiAGGR an aggregate, matching
                    ' the Long handles used throughout.
                    IfcEngine.engiGetAggrElement(IfcRolesList, pID, IfcEngine.sdaiINSTANCE, elementID)

                    ' Handles are appended in aggregate order without a zero check, so a failed
                    ' element read still adds a zero entry to the list.
                    relVoidsElements.Add(elementID)

                    ' Each collected element then has an instance attribute set to the zero handle
                    ' before the next member is read.
                    IfcEngine.sdaiPutAttrBN(elementID, StringResources.StringResources.GetString(8440), IfcEngine.sdaiINSTANCE, 0L)
                    pID += 1
                End While
                ' A new aggregate is created on an attribute of instance only after all members
                ' have been collected into the list.
                aggr = IfcEngine.sdaiCreateAggrBN(instance, StringResources.StringResources.GetString(8490))

            End If
            IfcEngine.sdaiGetAttrBN(instance, StringResources.StringResources.GetString(8516), IfcEngine.sdaiAGGR, IfcRolesList)
        End Sub

        ''' <summary>
        ''' Points every element collected by CollectVoidElements at instance. An empty list changes
        ''' nothing.
        ''' </summary>
        Private Shared Sub AssignVoidReferences(ByVal instance As Long, ByVal relVoidsElements As IList(Of Long))
            Dim element As Long
            ' The list is only read here, never changed, and handles are written in list order.
            For Each element In relVoidsElements
                IfcEngine.sdaiPutAttrBN(element, StringResources.StringResources.GetString(8542), IfcEngine.sdaiINSTANCE, instance)
            Next
        End Sub

        Friend Shared Sub CleanInstanceMemory(ByVal ifcModel As Long, ByVal sourceTable As Table)
            ' Engine memory for ifcModel is released by calling cleanMemory with 0L as its second
            ' argument.
            IfcEngine.cleanMemory(ifcModel, 0L)
        End Sub

        ''' <summary>
        ''' Builds a Brep from the item's shape data and stores it in the row's geometry cell.
        ''' Returns False, leaving the row unchanged, when instance is zero, the attribute check fails, or
        ''' no item yields a feature.
        ''' </summary>
        Friend Shared Function TryFillGeometryCell(ByVal instance As Long, ByVal row As Row, ByVal encoded As Boolean, ByVal model As Model) As Boolean
            ' geom stays Nothing unless at least one item yields a feature, and that Nullable
            ' check near the end alone decides the return value.
            Dim geom As Nullable(Of Brep3D) = Nothing
            Dim feature As Nullable(Of Feature3D) = Nothing
            Dim features As List(Of Feature3D) = Nothing
            Dim shell As Nullable(Of Shell3D) = Nothing
            Dim shells As List(Of Shell3D) = Nothing
            Dim items As Long = 0
            Dim itemCount As Long = 0
            Dim item As Long = 0
            Dim featureColumn As ColumnBase = Nothing

            ' Each nested check narrows the input: a nonzero instance, a name that matches after
            ' GetComparableName, then a readable item aggregate with at least one member.
            If instance <> 0 Then
                Dim attributeValue As String = ReadNamedAttribute(instance, StringResources.StringResources.GetString(8592), encoded)
                If Not String.IsNullOrEmpty(attributeValue) AndAlso GetComparableName(attributeValue) = StringResources.StringResources.GetString(8644) Then
                    If IfcEngine.sdaiGetAttrBN(instance, StringResources.StringResources.GetString(8656), IfcEngine.sdaiAGGR, items) <> 0 Then
                        itemCount = IfcEngine.sdaiGetMemberCount(items)
                        If itemCount > 0 Then
                            ' The list is sized to itemCount up front; CInt throws an
                            ' OverflowException if the engine reports more items than
                            ' Integer.MaxValue.
                            features = New List(Of Feature3D)(CInt(itemCount))
                            For itemIndex As Long = 0 To itemCount - 1
                                item = 0
                                ' feature is cleared at the start of every item, so an item of an
                                ' unmatched class, or one whose shell read fails, adds nothing
                                ' instead of repeating the previous feature.
                                feature = Nothing
                                IfcEngine.engiGetAggrElement(items, itemIndex, IfcEngine.sdaiINSTANCE, item)
                                If item <> 0 Then
                                    Dim className As String = AnsiPointerToString(IfcEngine.engiGetInstanceClassInfo(item))
                                    ' Four class names are tried in turn, each compared
                                    ' upper-cased; an item of any other class leaves feature
                                    ' Nothing and is skipped.
                                    If className.ToUpper() = StringResources.StringResources.GetString(8670).ToUpper() Then
                                        Dim outerShell As Long = 0
                                        ' These two classes have exactly one outer shell, which
                                        ' maps to geometry type FacetedBrep or FacetedBrepWithVoids.
                                        shells = New List(Of Shell3D)(1)
                                        If IfcEngine.sdaiGetAttrBN(item, StringResources.StringResources.GetString(8702), IfcEngine.sdaiINSTANCE, outerShell) <> 0 Then
                                            ' TryReadShell fills shell through ByRef, and
                                            ' shell.Value is read only after it returns True, so a
                                            ' failed read never reaches Value.
                                            If TryReadShell(shell, outerShell) Then
                                                shells.Add(shell.Value)
                                                feature = New Feature3D(shells, GeometryType.FacetedBrep)
                                            End If
                                        End If
                                    ElseIf className.ToUpper() = StringResources.StringResources.GetString(8716).ToUpper() Then
                                        Dim outerShell As Long = 0
                                        shells = New List(Of Shell3D)(1)
                                        If IfcEngine.sdaiGetAttrBN(item, StringResources.StringResources.GetString(8766), IfcEngine.sdaiINSTANCE, outerShell) <> 0 Then
                                            ' As in the branch above, a failed outer-shell read
                                            ' leaves feature Nothing and the item contributes
                                            ' nothing.
                                            If TryReadShell(shell, outerShell) Then
                                                shells.Add(shell.Value)
                                                feature = New Feature3D(shells, GeometryType.FacetedBrepWithVoids)
                                            End If
                                        End If
                                    ElseIf className.ToUpper() = StringResources.StringResources.GetString(8780).ToUpper() Then
                                        Dim shellList As Long = 0
                                        Dim shellCount As Long = 0
                                        ' A missing shell list or an empty one also leaves feature
                                        ' Nothing for this item.
                                        If IfcEngine.sdaiGetAttrBN(item, StringResources.StringResources.GetString(8832), IfcEngine.sdaiAGGR, shellList) <> 0 Then
                                            shellCount = IfcEngine.sdaiGetMemberCount(shellList)
                                            ' For list-based classes, shells that are zero or fail
                                            ' to read are skipped. The feature, FaceBasedSurfaceModel or ShellBasedSurfaceModel, is
                                            ' made only if at least one shell remains.
                                            If shellCount > 0 Then
                                                shells = New List(Of Shell3D)(CInt(shellCount))
                                                For shellIndex As Long = 0 To shellCount - 1
                                                    Dim shellInstance As Long = 0
                                                    IfcEngine.engiGetAggrElement(shellList, shellIndex, IfcEngine.sdaiINSTANCE, shellInstance)
                                                    ' AndAlso short-circuits, so TryReadShell is never
                                                    ' called for a zero shell handle.
                                                    If shellInstance <> 0 AndAlso TryReadShell(shell, shellInstance) Then
                                                        shells.Add(shell.Value)
                                                    End If
                                                Next
                                                ' Only the count matters for the outcome: three
                                                ' shells of which two fail to read still give one
                                                ' shell and a feature.
                                                If shells IsNot Nothing AndAlso shells.Count > 0 Then
                                                    feature = New Feature3D(shells, GeometryType.FaceBasedSurfaceModel)
                                                End If
                                            End If
                                        End If
                                    ElseIf className.ToUpper() = StringResources.StringResources.GetString(8854).ToUpper() Then
                                        Dim shellList As Long = 0
                                        Dim shellCount As Long = 0
                                        If IfcEngine.sdaiGetAttrBN(item, StringResources.StringResources.GetString(8908), IfcEngine.sdaiAGGR, shellList) <> 0 Then
                                            shellCount = IfcEngine.sdaiGetMemberCount(shellList)
                                            If shellCount > 0 Then
                                                shells = New List(Of Shell3D)(CInt(shellCount))
                                                For shellIndex As Long = 0 To shellCount - 1
                                                    Dim shellInstance As Long = 0
                                                    shell = Nothing
                                                    IfcEngine.engiGetAggrElement(shellList, shellIndex, IfcEngine.sdaiINSTANCE, shellInstance)
                                                    ' The same rule applies here: zero handles and
                                                    ' failed reads are dropped, and the rest keep their
                                                    ' list order.
                                                    If shellInstance <> 0 AndAlso TryReadShell(shell, shellInstance) Then
                                                        shells.Add(shell.Value)
                                                    End If
                                                Next
                                                If shells IsNot Nothing AndAlso shells.Count > 0 Then
                                                    feature = New Feature3D(shells, GeometryType.ShellBasedSurfaceModel)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                                ' The feature list can be shorter than itemCount; for example four
                                ' items with one of an unmatched class give three features.
                                If feature.HasValue Then
                                    features.Add(feature.Value)
                                End If
                            Next
                            ' One feature is enough to build the Brep3D; with none, geom stays
                            ' Nothing and the method returns False.
                            If features IsNot Nothing AndAlso features.Count > 0 Then
                                geom = New Brep3D(features)
                            End If
                        End If
                    End If
                End If
            End If

            If Not geom.HasValue Then
                Return False
            End If
            ' The column is looked up by key in the row's own table, and the Brep is stored in the
            ' binary form GetAsBinary produces for model.Cube.
            featureColumn = row.Table.Columns(StringResources.StringResources.GetString(8936))
            ' The cell is added only once geometry exists, so a False return means the row was not
            ' modified.
            row.Cells.Add(featureColumn.Key, geom.Value.GetAsBinary(model.Cube))
            Return True
        End Function

    End Class
End Namespace
