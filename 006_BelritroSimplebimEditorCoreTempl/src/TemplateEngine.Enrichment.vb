' Builds model-editing commands from template items: it fills cell values on the rows of a group,
' enriches rows by matching one column's text against a list of values, and moves and rotates
' every IFC site placement together with the geometry it contains. None of the methods edits the
' model directly; each appends commands to the caller's list, so nothing changes until that list
' is run. Column lookups pass through TryGetColumnIdentity, followed by TryFindColumn,
' TryFindTextColumn or TryFindSingleValueColumn, and numeric values pass through
' GetUnitConvertedValue before they are stored. RunEnrichment picks a table, a group, or per-row
' group properties depending on filterFromView and the table key.
Imports Belritro.Simplebim.Developer.Core.Units
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataView
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Commands
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Partial Public Class TemplateEngine

#Region "Command Execution"

''' <summary>
''' Adds one set-values command per applicable table for the rows of the group. If the item has no
''' find column, every group row in that table gets the value. Otherwise one filtered command is
''' added for each find value, so only rows whose find column matches that string under the resolved
''' operator and case rule are changed.
''' </summary>
Private Sub RunSetCellValuesOnGroup(item As TemplateItem.SetCellValuesBasedOnStringValues, group As DataModel.RowGroupBase, commands As List(Of ModelCommandBase), unitDefinitions As Dictionary(Of UnitType, UnitDefinitionBase))

    Dim table As DataModel.Table = Nothing
    Dim tableIdentity As IdentityBase = Nothing
    Dim setIdentity As IdentityBase = Nothing
    Dim setColumn As ColumnBase = Nothing

    ' Target is assigned before ResolveValues, so the values are resolved with the group-rows
    ' target already in place.
    item.Target = TemplateItem.SetCellValueTarget.GroupRows
    item.ResolveValues()

    Dim val As String
    Dim cmdString As SetCellValuesString
    Dim cmdBoolean As SetCellValuesBoolean
    Dim cmdInteger As SetCellValuesInteger
    Dim cmdDouble As SetCellValuesDouble
    Dim cmdDate As SetCellValuesDate
    Dim cmdDateTime As SetCellValuesDateTime
    Dim cmdTimeOfDay As SetCellValuesTimeOfDay
    Dim disposeGroup As Boolean

    ' An empty group produces no commands, but execution still reaches the dispose check at the
    ' end.
    If group.Rows.Count > 0 Then
        ' A group can span several tables; column identities are resolved again for each one,
        ' because the same key or name can map to a different column in each table.
        For Each table In group.Rows.GetApplicableTables()

            ' Despite its name, hasTable only records whether the set column's key or name
            ' resolved to an identity in this table.
            Dim hasTable As Boolean = TryGetColumnIdentity(item.SetColumnKeyOrName, item, table, True, setIdentity)
            Dim hasTargetColumn As Boolean = False
            If hasTable Then
                hasTargetColumn = Me.TryFindColumn(table, setIdentity, item, setColumn)
            End If

            If hasTargetColumn Then

                ' Unfiltered mode: each case adds its command and then uses Continue For to go to
                ' the next table, so the find-column code below is only reached when HasFindColumn
                ' is true.
                If Not item.HasFindColumn Then

                    Select Case setColumn.ColumnType

                        Case ColumnType.Boolean

                            cmdBoolean = New SetCellValuesBoolean(setColumn, group.Rows, item.SetValue.ValueBoolean)
                            commands.Add(cmdBoolean)
                            Continue For

                        ' Double and MeasureValue columns share this path: the template number is
                        ' converted into the column's unit using unitDefinitions, and the result
                        ' is nullable.
                        Case ColumnType.Double, ColumnType.MeasureValue

                            Dim setMeasureDouble As Double? = Me.GetUnitConvertedValue(item.SetValue.ValueDouble, setColumn, unitDefinitions)
                            cmdDouble = New SetCellValuesDouble(setColumn, group.Rows, setMeasureDouble)
                            commands.Add(cmdDouble)
                            Continue For

                        Case ColumnType.Integer

                            cmdInteger = New SetCellValuesInteger(setColumn, group.Rows, item.SetValue.ValueInteger)
                            commands.Add(cmdInteger)
                            Continue For

                        Case ColumnType.String

                            cmdString = New SetCellValuesString(setColumn, group.Rows, item.SetValue.ValueString)
                            commands.Add(cmdString)
                            Continue For

                        Case ColumnType.Date

                            cmdDate = New SetCellValuesDate(setColumn, group.Rows, item.SetValue.ValueAsDate)
                            commands.Add(cmdDate)
                            Continue For

                        Case ColumnType.DateTime

                            cmdDateTime = New SetCellValuesDateTime(setColumn, group.Rows, item.SetValue.ValueAsDate)
                            commands.Add(cmdDateTime)
                            Continue For

                        Case ColumnType.TimeOfDay

                            cmdTimeOfDay = New SetCellValuesTimeOfDay(setColumn, group.Rows, item.SetValue.ValueTimeOfDay)
                            commands.Add(cmdTimeOfDay)
                            Continue For

                        ' Column types not listed here get no command, and the loop moves to the
                        ' next table.
                        Case Else

                            Continue For

                    End Select

                End If

                ' tableIdentity holds the identity of the find column, not of a table. It must
                ' resolve to a text column, because the filtered commands compare strings.
                Dim hasFindTable As Boolean = TryGetColumnIdentity(item.FindColumnKeyOrName, item, table, True, tableIdentity)

                Dim hasFindColumn As Boolean = False
                If hasFindTable Then
                    hasFindColumn = Me.TryFindTextColumn(table, tableIdentity, item)
                End If

                If hasFindColumn Then

                    ' Each find value gives a separate command with the same set value. For
                    ' example, find values "A" and "B" on a String column add two commands, one
                    ' for rows matching "A" and one for rows matching "B". Column types without a
                    ' case here get no command.
                    For Each val In item.FindValues
                        Select Case setColumn.ColumnType

                            Case ColumnType.Boolean

                                cmdBoolean = New SetCellValuesBoolean(setColumn, group.Rows, tableIdentity, item.FindStringOperatorResolved, item.FindCaseSensitiveResolved, val, item.SetValue.ValueBoolean)
                                commands.Add(cmdBoolean)

                            Case ColumnType.Double, ColumnType.MeasureValue

                                Dim setMeasureDouble As Double? = Me.GetUnitConvertedValue(item.SetValue.ValueDouble, setColumn, unitDefinitions)
                                cmdDouble = New SetCellValuesDouble(setColumn, group.Rows, tableIdentity, item.FindStringOperatorResolved, item.FindCaseSensitiveResolved, val, setMeasureDouble)
                                commands.Add(cmdDouble)

                            Case ColumnType.Integer

                                cmdInteger = New SetCellValuesInteger(setColumn, group.Rows, tableIdentity, item.FindStringOperatorResolved, item.FindCaseSensitiveResolved, val, item.SetValue.ValueInteger)
                                commands.Add(cmdInteger)

                            Case ColumnType.String

                                cmdString = New SetCellValuesString(setColumn, group.Rows, tableIdentity, item.FindStringOperatorResolved, item.FindCaseSensitiveResolved, val, item.SetValue.ValueString)
                                commands.Add(cmdString)

                            Case ColumnType.Date

                                cmdDate = New SetCellValuesDate(setColumn, group.Rows, tableIdentity, item.FindStringOperatorResolved, item.FindCaseSensitiveResolved, val, item.SetValue.ValueAsDate)
                                commands.Add(cmdDate)

                            Case ColumnType.DateTime

                                cmdDateTime = New SetCellValuesDateTime(setColumn, group.Rows, tableIdentity, item.FindStringOperatorResolved, item.FindCaseSensitiveResolved, val, item.SetValue.ValueAsDate)
                                commands.Add(cmdDateTime)

                            Case ColumnType.TimeOfDay

                                cmdTimeOfDay = New SetCellValuesTimeOfDay(setColumn, group.Rows, tableIdentity, item.FindStringOperatorResolved, item.FindCaseSensitiveResolved, val, item.SetValue.ValueTimeOfDay)
                                commands.Add(cmdTimeOfDay)

                        End Select
                    Next

                End If

            End If
        Next
    End If

    If disposeGroup Then
        group.Dispose()
    End If
End Sub

''' <summary>
''' Matches rows by the text in the item's match column and writes the values of the set columns.
''' Entry index i of the match column pairs with entry i of every set column, so each set column
''' needs at least as many values as the match column. With filterFromView and the "[GROUP]" key,
''' the match values are group codes. Without filterFromView, the key is tried first as an object
''' class and then as a group.
''' </summary>
Private Sub RunEnrichment(item As TemplateItem.Enrichment, commands As List(Of ModelCommandBase), filterFromView As Boolean, modelView As Belritro.Simplebim.Developer.Core.DataCube.DataModelView.ModelView, unitDefinitions As Dictionary(Of UnitType, UnitDefinitionBase))

    Dim table As DataModel.Table = Nothing
    Dim matchingTableIdentity As IdentityBase = Nothing
    Dim setColumnIdentity As IdentityBase = Nothing
    Dim setColumn As ColumnBase = Nothing
    Dim calculationCode As String
    Dim rCollection As RowCollection
    Dim cmd As SetCellValues
    Dim cmdString As SetCellValuesString
    Dim cmdBoolean As SetCellValuesBoolean
    Dim cmdInteger As SetCellValuesInteger
    Dim cmdDouble As SetCellValuesDouble
    Dim hasTable As Boolean
    Dim hasColumn As Boolean
    Dim setEnrichColumns As List(Of TemplateItem.EnrichmentColumn) = Nothing
    Dim setMeasureDouble As Double?
    Dim group As DataModel.RowGroupBase = Nothing
    Dim hasGroup As Boolean

    Dim MatchEnrichColumn As TemplateItem.EnrichmentColumn = item.MatchColumn

    ' Without a match column there is nothing to match on, so the method returns before reaching
    ' the unknown-class report.
    If MatchEnrichColumn Is Nothing Then
        Return
    End If

    ' In this branch each match value names a group, and the set columns are written as properties
    ' of that group instead of as row cells.
    If item.TableKeyOrName = "[GROUP]" AndAlso filterFromView Then

        For index = 0 To MatchEnrichColumn.ColumnValues.Count - 1

            calculationCode = MatchEnrichColumn.ColumnValues(index).ValueString

            ' A code that does not resolve to a group is skipped without an error, and the other
            ' indices are still processed.
            If TryGetGroupInScope(calculationCode, False, unitDefinitions, modelView, group, hasGroup) Then

                For Each setColumnItem In item.SetColumns

                    ' Passes the value at the same index as the group code, so set-column value i
                    ' always belongs to group i.
                    Me.SetRowGroupPropertyValue(group, setColumnItem.ColumnKeyOrName, setColumnItem.ColumnValues(index), item, commands, unitDefinitions, modelView)
                Next
            End If

        Next

    ElseIf filterFromView = False Then

        ' The table lookup is tried first; the key is only treated as a group name when no object
        ' class matches it.
        If TryFindObjectClassIdentity(item.TableKeyOrName, item, modelView.Model, False, table) Then

            hasTable = True
            If table.Rows.Count > 0 Then

                ' The match column must resolve in this table and must be a text column, because
                ' rows are selected by a string comparison on it.
                hasColumn = TryGetColumnIdentity(MatchEnrichColumn.ColumnKeyOrName, item, table, True, matchingTableIdentity)
                Dim hasTargetCol As Boolean = False
                If hasColumn Then
                    hasTargetCol = Me.TryFindTextColumn(table, matchingTableIdentity, item)
                End If

                If hasTargetCol Then

                    setEnrichColumns = New List(Of TemplateItem.EnrichmentColumn)

                    For Each setEnrichColumn In item.SetColumns
                        ' Only set columns that resolve in this table and pass
                        ' TryFindSingleValueColumn are kept; the others are skipped here without a
                        ' command.
                        If TryGetColumnIdentity(setEnrichColumn.ColumnKeyOrName, item, table, True, setColumnIdentity) AndAlso TryFindSingleValueColumn(table, setColumnIdentity, item) Then
                            setEnrichColumns.Add(setEnrichColumn)
                        End If
                    Next
                End If

                ' setEnrichColumns is only created when hasTargetCol is true, so AndAlso is needed
                ' to keep Count from being read on Nothing.
                If hasTargetCol AndAlso setEnrichColumns.Count > 0 Then

                    ' For each match value the row query runs at most once and its result is
                    ' shared by every set column. For example, match values "A" and "B" with set
                    ' columns X and Y: index 0 finds the rows whose match column matches "A" and
                    ' sets X(0) and Y(0) on them, then index 1 does the same with "B".
                    For index = 0 To MatchEnrichColumn.ColumnValues.Count - 1

                        rCollection = Nothing

                        For Each setEnrichColumn In setEnrichColumns

                            ' The query is built lazily on the first set column of an index, or
                            ' again after the collection was cleared below.
                            If rCollection Is Nothing Then

                                calculationCode = MatchEnrichColumn.ColumnValues(index).ValueString

                                ' The query combines a table restriction with the string test, so
                                ' only rows of this table whose match column satisfies the
                                ' operator and case rule are returned.
                                Dim mQuery As New ModelRowQuery(table.Model)
                                mQuery.AddQueryItem(New TableInstanceQueryItem(table))
                                mQuery.AddQueryItem(New StringValueQueryItem({matchingTableIdentity}, MatchEnrichColumn.MatchOperatorResolved, MatchEnrichColumn.MatchCaseSensitiveResolved, calculationCode))

                                rCollection = Engine.Run(mQuery)

                            End If

                            ' When no row matches, no command is added for this value.
                            If rCollection.Count > 0 Then

                                ' setColumnIdentity is resolved again because the filtering loop
                                ' above left it pointing at the last set column it checked, not at
                                ' this one.
                                TryGetColumnIdentity(setEnrichColumn.ColumnKeyOrName, item, table, True, setColumnIdentity)
                                table.TryGetColumn(setColumnIdentity, setColumn)

                                Dim cellValue As Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValueBase = Nothing
                                Dim hasColumnType As Boolean = False

                                ' Each case turns the template value into a cell value of the
                                ' column's type. Column types without a case leave hasColumnType
                                ' False, so no command is added.
                                Select Case setColumn.ColumnType

                                    Case ColumnType.Boolean
                                        hasColumnType = True
                                        cellValue = setEnrichColumn.ColumnValues(index).ValueAsBooleanValue
                                    Case ColumnType.Double
                                        hasColumnType = True
                                        setMeasureDouble = Me.GetUnitConvertedValue(setEnrichColumn.ColumnValues(index).ValueDouble, setColumn, unitDefinitions)
                                        If setMeasureDouble.HasValue Then
                                            cellValue = New DoubleValue(setMeasureDouble.Value)
                                        End If
                                    Case ColumnType.MeasureValue
                                        hasColumnType = True
                                        ' A unit given on the enrichment column overrides the
                                        ' default: the value is converted from that unit into the
                                        ' column's own unit instead of through unitDefinitions.
                                        If setEnrichColumn.HasColumnUnit Then
                                            setMeasureDouble = Me.GetUnitConvertedValue(setEnrichColumn.ColumnValues(index).ValueDouble, DirectCast(setColumn, Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.MeasureValueColumnBase).Unit, setEnrichColumn.ColumnUnit)
                                        Else
                                            setMeasureDouble = Me.GetUnitConvertedValue(setEnrichColumn.ColumnValues(index).ValueDouble, setColumn, unitDefinitions)
                                        End If
                                        If setMeasureDouble.HasValue Then
                                            cellValue = New MeasureValue(setMeasureDouble.Value)
                                        End If
                                    Case ColumnType.Integer
                                        hasColumnType = True
                                        cellValue = setEnrichColumn.ColumnValues(index).ValueAsIntegerValue
                                    Case ColumnType.String
                                        hasColumnType = True
                                        cellValue = setEnrichColumn.ColumnValues(index).ValueAsStringValue
                                    Case ColumnType.Date
                                        hasColumnType = True
                                        cellValue = setEnrichColumn.ColumnValues(index).ValueAsDateValue
                                    Case ColumnType.DateTime
                                        hasColumnType = True
                                        cellValue = setEnrichColumn.ColumnValues(index).ValueAsDateTimeValue
                                    Case ColumnType.TimeOfDay
                                        hasColumnType = True
                                        cellValue = setEnrichColumn.ColumnValues(index).ValueAsTimeOfDayValue
                                End Select

                                ' A command is still added when a numeric conversion returned no
                                ' value; cellValue is then Nothing.
                                If hasColumnType Then
                                    cmd = New SetCellValues(setColumn, rCollection, cellValue)
                                    commands.Add(cmd)
                                End If

                                ' When the set column is the match column itself, the cached rows
                                ' are cleared, so any later set column for this index runs the
                                ' query again.
                                If MatchEnrichColumn.ColumnKeyOrName.Equals(setEnrichColumn.ColumnKeyOrName, StringComparison.OrdinalIgnoreCase) Then
                                    rCollection = Nothing
                                End If

                            End If

                        Next
                    Next

                End If

            End If
        ElseIf TryGetGroupInScope(item.TableKeyOrName, True, unitDefinitions, modelView, group, hasGroup) Then

            ' Group mode: instead of running its own query, this uses filtered commands on the
            ' group's rows, which do the string match on the match column.
            hasTable = True
            If group.Rows.Count > 0 Then

                ' Each table in the group is resolved separately, in the same way as in the
                ' group-rows method above.
                For Each table In group.Rows.GetApplicableTables()

                    hasColumn = TryGetColumnIdentity(MatchEnrichColumn.ColumnKeyOrName, item, table, True, matchingTableIdentity)
                    Dim hasTargetCol As Boolean = False
                    If hasColumn Then
                        hasTargetCol = Me.TryFindTextColumn(table, matchingTableIdentity, item)
                    End If

                    If hasTargetCol Then

                        setEnrichColumns = New List(Of TemplateItem.EnrichmentColumn)

                        For Each setEnrichColumn In item.SetColumns
                            If TryGetColumnIdentity(setEnrichColumn.ColumnKeyOrName, item, table, True, setColumnIdentity) AndAlso TryFindSingleValueColumn(table, setColumnIdentity, item) Then
                                setEnrichColumns.Add(setEnrichColumn)
                            End If
                        Next
                    End If

                    If hasTargetCol AndAlso setEnrichColumns.Count > 0 Then

                        ' Here set columns form the outer loop and match values the inner loop.
                        ' The result is the same per-value, per-column pairing as in the table
                        ' branch.
                        For Each setEnrichColumn In setEnrichColumns

                            TryGetColumnIdentity(setEnrichColumn.ColumnKeyOrName, item, table, True, setColumnIdentity)
                            table.TryGetColumn(setColumnIdentity, setColumn)

                            For index = 0 To MatchEnrichColumn.ColumnValues.Count - 1

                                calculationCode = MatchEnrichColumn.ColumnValues(index).ValueString

                                ' Only Boolean, Double/MeasureValue, Integer and String columns
                                ' are handled here; Date, DateTime and TimeOfDay columns get no
                                ' command. A column unit on the enrichment column is not applied
                                ' in this path.
                                Select Case setColumn.ColumnType

                                    Case ColumnType.Boolean

                                        cmdBoolean = New SetCellValuesBoolean(setColumn, group.Rows, matchingTableIdentity, MatchEnrichColumn.MatchOperatorResolved, MatchEnrichColumn.MatchCaseSensitiveResolved, calculationCode, setEnrichColumn.ColumnValues(index).ValueBoolean)
                                        commands.Add(cmdBoolean)

                                    Case ColumnType.Double, ColumnType.MeasureValue

                                        setMeasureDouble = Me.GetUnitConvertedValue(setEnrichColumn.ColumnValues(index).ValueDouble, setColumn, unitDefinitions)
                                        cmdDouble = New SetCellValuesDouble(setColumn, group.Rows, matchingTableIdentity, MatchEnrichColumn.MatchOperatorResolved, MatchEnrichColumn.MatchCaseSensitiveResolved, calculationCode, setMeasureDouble)
                                        commands.Add(cmdDouble)

                                    Case ColumnType.Integer

                                        cmdInteger = New SetCellValuesInteger(setColumn, group.Rows, matchingTableIdentity, MatchEnrichColumn.MatchOperatorResolved, MatchEnrichColumn.MatchCaseSensitiveResolved, calculationCode, setEnrichColumn.ColumnValues(index).ValueInteger)
                                        commands.Add(cmdInteger)

                                    Case ColumnType.String

                                        cmdString = New SetCellValuesString(setColumn, group.Rows, matchingTableIdentity, MatchEnrichColumn.MatchOperatorResolved, MatchEnrichColumn.MatchCaseSensitiveResolved, calculationCode, setEnrichColumn.ColumnValues(index).ValueString)
                                        commands.Add(cmdString)
                                End Select
                            Next
                        Next

                    End If
                Next
            End If

            ' The group from TryGetGroupInScope is disposed once all commands for it have been
            ' built, whether or not it had rows.
            If hasGroup Then
                group.Dispose()
            End If
        End If
    End If

    ' hasTable is only set in the filterFromView = False branch, when the key resolved to a table
    ' or to a group.
    If Not hasTable Then
        ReportAppError(String.Format("Unknown Object Class or Group: {0}", item.TableKeyOrName), item)
    End If

End Sub

#Region "Advanced Commands"

''' <summary>
''' For each placement actor of each IfcSite row that has a transformation, replaces its matrix with
''' the adjustment multiplied by the current matrix. It then adds transformation commands for every
''' row contained under that site, and for the openings of those rows, using the same adjustment.
''' </summary>
Private Sub RunMoveAndRotate(item As TemplateItem.MoveAndRotate, commands As List(Of ModelCommandBase), model As Model, unitDefinitions As Dictionary(Of UnitType, UnitDefinitionBase))

    Dim ifcSiteTable As DataModel.Table = model.Tables("IFC4:IfcSite")
    Dim siteTableRow As Row
    Dim ifcSiteProductPlacementActors As List(Of Actor3D)

    ' Every site row is processed, so a model with several sites has each of them moved by the
    ' same item.
    For Each siteTableRow In ifcSiteTable.Rows

        ifcSiteProductPlacementActors = Nothing
        ' The list is reset before each call, so a site without actors cannot reuse actors from
        ' the site before it.
        If Helpers.ActorHelper.TryGetActors(siteTableRow, siteTableRow.Model, True, ifcSiteProductPlacementActors) Then

            For Each siteActor As Actor3D In ifcSiteProductPlacementActors

                ' Actors without a transformation are skipped, and so are the rows contained under
                ' them.
                If Not siteActor.HasTransformation Then
                    Continue For
                End If

                Dim actor_M As Matrix4 = Nothing
                Dim adjustedMatrix As Matrix4 = Nothing
                ' Works on a Matrix4 copy of the current transformation, so the adjustment can be
                ' computed from it before the new matrix is stored.
                actor_M = New Matrix4(siteActor.TransformationMatrix)

                ' The adjustment is built relative to the actor's current matrix; the item and
                ' unitDefinitions supply the move and rotation amounts.
                adjustedMatrix = Me.GetMoveAndRotateMatrix(actor_M, item, model, unitDefinitions)

                ' The adjustment multiplies from the left, and Get() turns the product back into
                ' the form that the set-matrix command takes.
                Dim setActor3DTransformationMatrixCmd As New SetActor3DTransformationMatrix(siteActor, (adjustedMatrix * actor_M).Get(), model)
                commands.Add(setActor3DTransformationMatrixCmd)

                ' Changes (Derived) will be made for all related contained Geometry
                Dim appliedTransform As Matrix4 = adjustedMatrix

                ' A new row collection and dictionary are created for each site actor. Contained
                ' rows are therefore collected again for every actor of the same site, and the
                ' dictionary is shared only by the calls made for this one actor.
                Dim rowCollection As New RowCollection()
                Dim TransAndOpenings As New Dictionary(Of Actor3D, Boolean)
                ContainmentHelper.GetContainedRowsRecursive(siteTableRow, rowCollection)

                For Each cRow In rowCollection

                    Dim openings_RC As RowCollection = Nothing

                    Dim HasOpeningsIdentity As ColumnBase = Nothing
                    ' The HasOpenings column is looked up by identity key on each row's own table,
                    ' so rows in tables without that column get no opening handling.
                    HasOpeningsIdentity = cRow.Table.Columns(Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.GetJumpAttributeIdentityKey("IfcElement", "HasOpenings"))
                    If HasOpeningsIdentity IsNot Nothing AndAlso cRow.Helper.TryGetReferencedRows(HasOpeningsIdentity.Key, openings_RC) Then
                        ' Openings are handed to AddActorTransformationCommands before the element
                        ' that has them, using the same transform and the same dictionary.
                        For Each openingRow In openings_RC

                            AddActorTransformationCommands(commands, model, appliedTransform, TransAndOpenings, openingRow)
                        Next
                    End If

                    AddActorTransformationCommands(commands, model, appliedTransform, TransAndOpenings, cRow)
                Next
            Next
        End If

    Next

End Sub

#End Region


#End Region

End Class
