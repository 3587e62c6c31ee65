' Turns aggregate attributes of instances read through the IfcEngine SDAI calls into cells of data
' cube rows, and adds instance rows with optional reference geometry. CollectReferenceCells maps
' each aggregate member to a table by its entity type and stores table and row key pairs.
' CollectStringAndDoubleCells reads members as text or as real numbers, depending on which
' identity the row's table carries. ResolveGeometryRow uses the import options and entity codes to
' decide whether to load geometry before adding the row through AddRowForCode. InitializeTables
' assigns the column fields, so it has to run before anything reads them.
Imports Belritro.GeometryServices
Imports Belritro.simplebim.Developer.Core
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex
Imports IfcGeometryImport
Imports IfcInterop
Imports PolygonCruncherWrapper

Namespace IfcCubeImport

    Partial Friend Class CubeImporter
        Implements Progress.IWithProgressReporting

#Region "Fields"

        ''' <summary>
        ''' Assigned from the measure table in InitializeTables and stays Nothing until that runs.
        ''' </summary>
        Private _measureListColumn As MeasureValueListColumn
        ''' <summary>
        ''' Assigned from the list table in InitializeTables and stays Nothing until that runs.
        ''' </summary>
        Private _doubleListColumn As DoubleListColumn

#End Region

#Region "Methods"

        ''' <summary>
        ''' Adds the instances of an aggregate attribute as references to the rows of their tables.
        ''' </summary>
        Private Sub CollectReferenceCells(ByVal column As ColumnBase, ByVal targetRow As Row, ByVal entityHandle As Long, ByVal instanceHandle As Long, ByVal attributeHandle As Long, ByVal sourceTable As Table)

            Dim memberIndex As Integer
            Dim aggregateHandle As Long, memberCount As Long
            Dim references As ReferenceValueList
            Dim memberHandle As Long
            Dim targetTable As Table

            memberIndex = 0
            aggregateHandle = 0
            memberCount = 0
            ' A zero result counts as no aggregate, so the row gets no cell, the same outcome as
            ' an empty aggregate.
            If IfcEngine.sdaiGetAttr(entityHandle, instanceHandle, IfcEngine.sdaiAGGR, aggregateHandle) = 0 Then Return
            memberCount = IfcEngine.sdaiGetMemberCount(aggregateHandle)

            ' The capacity is set to the member count, but skipped members leave part of it
            ' unused.
            references = New ReferenceValueList(CInt(memberCount))

            While memberIndex < memberCount
                memberHandle = 0
                ' Members are requested as instance handles, and a member that yields a zero
                ' handle is skipped.
                IfcEngine.engiGetAggrElement(aggregateHandle, memberIndex, IfcEngine.sdaiINSTANCE, memberHandle)
                If memberHandle <> 0 Then
                    Dim instanceType As Long = 0
                    instanceType = IfcEngine.sdaiGetInstanceType(memberHandle)
                    ' Members whose type is in the excluded set add no reference.
                    If Not ContainsExcludedEntity(instanceType) Then
                        Dim found As Boolean = True
                        targetTable = Nothing

                        ' The first matching type wins, and the fixed types route to fixed tables.
                        ' Both context types share ContextTable, and _documentOffset and
                        ' _costOffset share RelationTable.
                        If instanceType = _contextTypeA Then
                            targetTable = ContextTable
                        ElseIf instanceType = _contextTypeB Then
                            targetTable = ContextTable
                        ElseIf instanceType = _classificationTypeCode Then
                            targetTable = ProjectTable
                        ElseIf instanceType = _connectionTypeId Then
                            targetTable = ConnectionTable
                        ElseIf instanceType = _referenceTypeId Then
                            targetTable = ReferenceTable
                        ElseIf instanceType = _colorOffset Then
                            targetTable = ValueTable
                        ElseIf instanceType = _actorRowCode Then
                            targetTable = ElementTable
                        ElseIf instanceType = _fifteenthEntityHandle Then
                            targetTable = GroupTable
                        ElseIf instanceType = _documentOffset Then
                            targetTable = RelationTable
                        ElseIf instanceType = _costOffset Then
                            targetTable = RelationTable
                        ElseIf instanceType = _materialTypeId Then
                            targetTable = MaterialTable
                        Else
                            ' Any other type is looked up in _tablesByHandle. If it is absent,
                            ' found becomes False and the member is dropped, so an aggregate of 3
                            ' members with one unknown type gives a list of 2.
                            found = _tablesByHandle.TryGetValue(instanceType, targetTable)
                        End If

                        If found Then
                            ' The reference pairs the target table's key with the row key read
                            ' from the member itself, so the cell points at that member's row.
                            references.Add(New ReferenceValue(targetTable.Key, ReadRowKey(memberHandle)))
                        End If
                    End If
                End If
                memberIndex += 1
            End While

            ' Only a non-empty list becomes a cell, so a missing cell means no member could be
            ' resolved.
            If references.Count <= 0 Then Return
            targetRow.Cells.Add(column.Key, references)
        End Sub

        ''' <summary>
        ''' Reads the members of an aggregate attribute into a text list or a number list cell.
        ''' </summary>
        Private Sub CollectStringAndDoubleCells(ByVal column As ColumnBase, ByVal targetRow As Row, ByVal entityHandle As Long, ByVal instanceHandle As Long)

            Dim memberIndex As Integer
            Dim aggregateHandle As Long, memberCount As Long
            Dim memberHandle As Long

            memberIndex = 0
            aggregateHandle = 0
            memberCount = 0

            ' The identities of the row's table choose the branch. One identity gives a text list,
            ' another gives a numeric list, and a table with neither gets nothing.
            If targetRow.Table.Identities.Contains(FeatureFlags.StringLookup.GetString(41786)) Then
                ' In the text branch, only the single named column is filled and every other
                ' column is left empty.
                If column.Name <> FeatureFlags.StringLookup.GetString(41852) Then Return

                Dim stringList As New StringValueList()
                memberIndex = 0
                memberCount = 0
                If IfcEngine.sdaiGetAttr(entityHandle, instanceHandle, IfcEngine.sdaiAGGR, aggregateHandle) = 0 Then Return
                memberCount = IfcEngine.sdaiGetMemberCount(aggregateHandle)

                While memberIndex < memberCount
                    memberHandle = 0
                    ' Each member is fetched as a Unicode string value and decoded with the
                    ' configured encoding.
                    IfcEngine.engiGetAggrElement(aggregateHandle, memberIndex, sdaiUNICODE, memberHandle)
                    stringList.AddItem(IfcEngineInterop.ReadStringValue(memberHandle, _options.GetEncoding()))
                    memberIndex += 1
                End While

                ' Unlike reference cells, the text list is added even when the aggregate has no
                ' members.
                targetRow.Cells.Add(column.Key, stringList)
                Return
            End If

            If Not targetRow.Table.Identities.Contains(FeatureFlags.StringLookup.GetString(41890)) Then Return

            Dim doubleList As New DoubleValueList()
            memberIndex = 0
            memberCount = 0
            If IfcEngine.sdaiGetAttr(entityHandle, instanceHandle, IfcEngine.sdaiAGGR, aggregateHandle) = 0 Then Return
            memberCount = IfcEngine.sdaiGetMemberCount(aggregateHandle)

            ' isConsistent stays True only while every non-null member shares one type path and is
            ' a real. first marks the member whose path becomes the reference.
            Dim isConsistent As Boolean = True, first As Boolean = True, typePath As String = String.Empty

            While memberIndex < memberCount
                memberHandle = 0
                Dim value As Double = 0
                ' Members come back as ADB handles, and a zero handle is skipped without affecting
                ' consistency.
                IfcEngine.engiGetAggrElement(aggregateHandle, memberIndex, IfcEngine.sdaiADB, memberHandle)

                If memberHandle <> 0 Then
                    ' Paths are compared in upper case, so two paths that differ only in letter
                    ' case still match.
                    Dim currentPath As String = IfcEngineInterop.PointerToAnsiString(IfcEngine.sdaiGetADBTypePath(memberHandle, 0)).ToUpper()
                    If first Then
                        typePath = currentPath
                        first = False
                    ElseIf typePath <> currentPath Then
                        isConsistent = False
                        Exit While
                    End If

                    Dim adbType As Long = IfcEngine.sdaiGetADBType(memberHandle)
                    ' A member of any other ADB type, such as an integer, also makes the list
                    ' inconsistent.
                    If adbType = IfcEngine.sdaiREAL Then
                        IfcEngine.sdaiGetADBValue(memberHandle, IfcEngine.sdaiREAL, value)
                        doubleList.AddItem(value)
                    Else
                        isConsistent = False
                        Exit While
                    End If
                End If

                memberIndex += 1
            End While

            If isConsistent Then
                ' The resolved column type of the shared path chooses the list kind, and the path
                ' is stored with the cell.
                Dim dataType As ColumnType = DefinedTypes.GetResolvedDataType(typePath)

                If dataType = ColumnType.Double Then
                    targetRow.Cells.Add(column.Key, doubleList, typePath)
                    Return
                End If

                If dataType = ColumnType.MeasureValue Then
                    ' The values are copied one by one into a measure list, keeping their order.
                    Dim measureList As New MeasureValueList()

                    For Each d As Double In doubleList.Items
                        measureList.AddItem(d)
                    Next

                    targetRow.Cells.Add(column.Key, measureList, typePath)
                    Return
                End If

                ' A path that resolves to neither type gives a warning naming the column and the
                ' path, and no cell is added.
                Application.ReportWarning(String.Format(FeatureFlags.StringLookup.GetString(41940), column.Name, typePath))
                Return
            End If

            ' Reached only after a path mismatch or a non-real member.
            Application.ReportWarning(FeatureFlags.StringLookup.GetString(42046) & column.Name)
        End Sub

        ''' <summary>
        ''' Adds the row of an instance, with its reference geometry when the options and codes allow it.
        ''' </summary>
        Private Function ResolveGeometryRow(ByVal instance As Long, ByVal targetTable As Table, ByVal forceGeometry As Boolean, ByVal lineNumber As Long, ByVal entityType As Long, ByVal codeA As Long, ByVal codeB As Long, ByVal codeC As Long, ByVal cruncher As MyPolygonCruncher, ByVal geometryIndices As Dictionary(Of Long, Dictionary(Of ArrayKeys.ArrayKey, ReferenceGeometryItemKey))(), ByVal mappedItemIndex As Dictionary(Of ItemKeyTable.RecordCollection, ReferenceGeometryItemKey), ByVal offsetX As Double, ByVal offsetY As Double, ByVal offsetZ As Double) As Row

            Dim actor As Actor3D = Nothing
            Dim matchesCode As Boolean = False
            Dim noActorKey As ActorKey = Nothing
            Dim result As Row

            ' The no-geometry option overrides everything, including forceGeometry, and the row is
            ' added without an actor.
            If _options.GetNoGeometry() Then
                Return AddRowForCode(entityType, targetTable, noActorKey, lineNumber)
            End If

            ' The code match is only computed when opening properties are not skipped. Otherwise
            ' it stays False, and it is also passed to the loader as False.
            If Not _options.GetSkipOpeningProperties() Then
                matchesCode = MatchesAnyCode(entityType, codeA, codeB, codeC)
            End If

            ' Without forceGeometry, geometry loads only when properties are not skipped and the
            ' type matches a code. For example, skip=False with match=True loads, while skip=True
            ' adds a bare row. With forceGeometry set, loading always proceeds.
            If Not forceGeometry Then
                If _options.GetSkipOpeningProperties() OrElse Not matchesCode Then
                    Return AddRowForCode(entityType, targetTable, noActorKey, lineNumber)
                End If
            End If

            ' actor starts as Nothing and the new row is keyed by actor.Key, so a successful load
            ' must leave actor set.
            If GeometryLoader.AddReferenceGeometry(instance, targetTable, entityType, actor, _model, _modelHandle, _options.GetLoadNormals(), _options.GetGeometryCodeForLoadNormals(), _options.GetEncoding(), geometryIndices, mappedItemIndex, _options.GetImportFaces(), cruncher, False, offsetX, offsetY, offsetZ, _options.GetP21LineNumbers(), lineNumber, matchesCode, _options.GetGeometryOffset()) Then
                result = AddRowForCode(entityType, targetTable, actor.Key, lineNumber)
                ' The second pass passes True in place of False and reuses the same actor. Its
                ' result is ignored because the row already exists.
                If _options.GetAdditionalGeometry() Then
                    GeometryLoader.AddReferenceGeometry(instance, targetTable, entityType, actor, _model, _modelHandle, _options.GetLoadNormals(), _options.GetGeometryCodeForLoadNormals(), _options.GetEncoding(), geometryIndices, mappedItemIndex, _options.GetImportFaces(), cruncher, True, offsetX, offsetY, offsetZ, _options.GetP21LineNumbers(), lineNumber, matchesCode, _options.GetGeometryOffset())
                End If
                Return result
            End If

            ' A failed load still adds the row, only without an actor key.
            Return AddRowForCode(entityType, targetTable, noActorKey, lineNumber)
        End Function

        ''' <summary>
        ''' Looks up the tables and columns that the import fills.
        ''' </summary>
        Private Sub InitializeTables()

            Dim propertyTable As Table = Nothing
            Dim measureTable As Table = Nothing
            Dim listTable As Table = Nothing

            ' The tables and columns are looked up by names taken from the string lookup.
            propertyTable = _model.Tables(FeatureFlags.StringLookup.GetString(42164))
            measureTable = _model.Tables(FeatureFlags.StringLookup.GetString(42208))
            listTable = _model.Tables(FeatureFlags.StringLookup.GetString(42256))

            ' These column fields are shared with the other import methods of the class.
            _referenceColumn = propertyTable.Columns(FeatureFlags.StringLookup.GetString(42294))
            _booleanColumn = propertyTable.Columns(FeatureFlags.StringLookup.GetString(42360))
            _stringColumn = propertyTable.Columns(FeatureFlags.StringLookup.GetString(42434))
            MeasureColumnA = propertyTable.Columns(FeatureFlags.StringLookup.GetString(42520))
            MeasureColumnB = propertyTable.Columns(FeatureFlags.StringLookup.GetString(42596))
            ReferenceColumnA = propertyTable.Columns(FeatureFlags.StringLookup.GetString(42672))
            ReferenceColumnB = propertyTable.Columns(FeatureFlags.StringLookup.GetString(42748))

            ' This column is looked up in the measure table, not in the property table.
            _measureListColumn = measureTable.Columns(FeatureFlags.StringLookup.GetString(42824))

            ' This column comes from the third table, which is used only here.
            _doubleListColumn = listTable.Columns(FeatureFlags.StringLookup.GetString(42896))
        End Sub

#End Region

    End Class

End Namespace
