' Turns copy and set template items into data-cube model commands, which are added to a list from
' the caller and not run here. For a copy item, the named object class or object group becomes
' rows grouped by table. A target column is then found for each table, and the method queues
' either one CopyGroupValues command or one CopyCellValues command per source group header.
' GetFromTableAndColumn works out where those values come from. For a set item, each target key is
' tried as an object class, and a typed SetCellValues command is picked from the target column's
' type; if no class matches, the item is tried as a group.
Option Strict On

Imports Belritro.Simplebim.Developer.Core.DataCube.Commands
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query

Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem

Partial Public Class TemplateEngine

#Region "Execute and Commands"

#Region "Execute CopyCellValues"

      ''' <summary>
      ''' Resolves TableKeyOrName first as an object class and only if that fails as a group in
      ''' scope. The result is a map from each table to a display name and its rows, so the later
      ''' loop treats one class and a mixed group the same way. A class with no rows is still a
      ''' valid item, but it leaves the map empty, so it produces no command and no error.
      ''' </summary>
      Private Sub ExecuteCopyCellValues(ByVal copyItem As TemplateItem.CopyCellValues, ByVal commands As List(Of Developer.Core.DataCube.Commands.ModelCommandBase), ByVal templateFile As String, ByVal unitDefinitions As Dictionary(Of Developer.Core.Units.UnitType, Developer.Core.Units.UnitDefinitionBase), ByVal currentView As ModelView)

          Dim targetTable As Table = Nothing
          Dim rowGroup As RowGroupBase = Nothing
          ' Maps each table to the name used in error messages and the rows to act on. For a class
          ' match the name is the text from the template; for a group it is each table's own Name.
          Dim tableAndRows As New Dictionary(Of Table, Tuple(Of String, RowCollection))()
          Dim validItem As Boolean
          Dim mustBeDisposed As Boolean

          If (TryFindObjectClassIdentity(copyItem.TableKeyOrName, copyItem, currentView.Model, False, targetTable)) Then

              validItem = True

              ' Empty classes are left out of the map here, so they yield neither commands nor
              ' errors.
              If (targetTable.Rows.Count > 0) Then
                  tableAndRows.Add(targetTable, New Tuple(Of String, RowCollection)(copyItem.TableKeyOrName, New RowCollection(targetTable.Rows)))
              End If

          ElseIf (TryGetGroupInScope(copyItem.TableKeyOrName, True, unitDefinitions, currentView, rowGroup, mustBeDisposed)) Then

              validItem = True

              ' A group's rows may come from several tables. The first row of each table creates
              ' its entry and later rows of that table are appended. For example, rows A1, B1, A2
              ' give A with [A1, A2] and B with [B1].
              For Each tableRow As Row In rowGroup.Rows
                  If Not (tableAndRows.ContainsKey(tableRow.Table)) Then
                      Dim tableRows As New RowCollection(tableRow)
                      tableAndRows.Add(tableRow.Table, New Tuple(Of String, RowCollection)(tableRow.Table.Name, tableRows))
                  Else
                      tableAndRows(tableRow.Table).Item2.Add(tableRow)
                  End If
              Next
          End If

          ' validItem is set only by a successful lookup, so this error fires only when the key
          ' matched neither a class nor a group.
          If Not (validItem) Then

              ReportAppError(String.Format("Unknown Object Class or Object Group: {0}", copyItem.TableKeyOrName), copyItem)

          Else

              Dim targetColumn As ColumnBase, rows As RowCollection, tableName As String, columnIdentity As IdentityBase = Nothing

              For Each kvp As KeyValuePair(Of Table, Tuple(Of String, RowCollection)) In tableAndRows

                  targetTable = kvp.Key
                  tableName = kvp.Value.Item1
                  rows = kvp.Value.Item2

                  ' This lookup gets no item to report against, so the error for a missing target
                  ' column is raised here, naming the table that was searched. The remaining
                  ' tables are still processed.
                  If Not (TryGetColumnIdentityInternal(copyItem.ToColumnKeyOrName, targetTable, columnIdentity)) Then
                      ReportAppError(String.Format("Object Class {0} does not have a property with the key or name {1}", tableName, copyItem.ToColumnKeyOrName), copyItem)
                      Continue For
                  End If

                  ' The column is fetched by the resolved identity's Key, so the template may have
                  ' given either the key or the name.
                  targetColumn = targetTable.Columns(columnIdentity.Key)

                  ' On the group copy path, the from column, group classification and parent
                  ' classification are each optional. Each stays Nothing when blank or not found,
                  ' and the classification lookups use TryGetValue, which reports nothing.
                  If copyItem.IsCopyFromGroup Then

                      Dim sourceGroupHeaderColumnIdentity As IdentityBase = Nothing

                      Dim groupClassification As ClassificationBase = Nothing, parentHeaderClassification As ClassificationBase = Nothing

                      If Not String.IsNullOrEmpty(copyItem.FromColumnKeyOrName) Then
                          'The key of the object group column is specified.
                          TryGetColumnIdentity(copyItem.FromColumnKeyOrName, copyItem, targetTable, True, sourceGroupHeaderColumnIdentity)
                      End If

                      If Not String.IsNullOrEmpty(copyItem.RefGroupClassificationKey) Then
                          'An object group classification is specified.
                          currentView.Cube.Classifications.TryGetValue(copyItem.RefGroupClassificationKey, groupClassification)
                      End If

                      If Not String.IsNullOrEmpty(copyItem.RefParentGroupClassificationKey) Then
                          'A group header classification is specified (to filter the group headers)
                          currentView.Cube.Classifications.TryGetValue(copyItem.RefParentGroupClassificationKey, parentHeaderClassification)
                      End If

                      ' Without a group classification no command is queued and no error is
                      ' reported. The header column identity and the parent classification are
                      ' passed on even when they are Nothing.
                      If (groupClassification IsNot Nothing) Then
                          Dim copyGroupCommand As New Developer.Core.DataCube.Commands.CopyGroupValues(targetTable, rows, sourceGroupHeaderColumnIdentity, columnIdentity, groupClassification, parentHeaderClassification, copyItem.RefParentGroupName, copyItem.CopyEmptyValuesResolved, copyItem.OverwriteNonEmptyValuesResolved, copyItem.RegularExpressions)
                          commands.Add(copyGroupCommand)
                      End If
                      ' Skips the cell copy path below, so a group copy item never also produces
                      ' CopyCellValues commands for this table.
                      Continue For
                  End If

                  ' These stay Nothing unless GetFromTableAndColumn fills them. In the modes that
                  ' don't assign them, sourceTable and sourceColumnIdentity reach the command as
                  ' Nothing.
                  Dim sourceGroupHeaders As HashSet(Of IdentityBase) = Nothing, sourceTable As Table = Nothing, sourceColumnIdentity As IdentityBase = Nothing

                  If Not (GetFromTableAndColumn(copyItem, targetColumn, sourceGroupHeaders, sourceTable, sourceColumnIdentity)) Then
                      Continue For
                  End If

                  ' Queues one command per source header with the same target column and rows. For
                  ' example, a from column that resolves to three identities gives three commands.
                  For Each sourceGroupHeader As IdentityBase In sourceGroupHeaders

                      Dim copyCellCommand As New Developer.Core.DataCube.Commands.CopyCellValues(targetColumn, rows, sourceGroupHeader, sourceColumnIdentity, sourceTable, copyItem.UseLastFromTable, copyItem.CopyEmptyValuesResolved, copyItem.OverwriteNonEmptyValuesResolved, copyItem.RegularExpressions)

                      commands.Add(copyCellCommand)
                  Next
              Next
          End If

          ' The group is disposed only when TryGetGroupInScope said this call owns it, and only
          ' after every command has been built from its rows.
          If (mustBeDisposed AndAlso rowGroup IsNot Nothing) Then
              rowGroup.Dispose()
          End If
      End Sub

      ''' <summary>
      ''' Gets the Group Header identity and source table to be used for extraction of values. 
      ''' </summary>
      Private Function GetFromTableAndColumn(ByVal copyItem As TemplateItem.CopyCellValues, ByVal targetColumn As ColumnBase, ByRef fromGroupHeaders As HashSet(Of IdentityBase), ByRef fromTable As Table, ByRef fromColumnIdentity As IdentityBase) As Boolean

          Dim groupHeaders As HashSet(Of IdentityBase) = Nothing

          Dim cubeIdentity As IdentityBase = Nothing, sourceTable As Table = Nothing, refColumnIdentity As IdentityBase = Nothing

          ' Picks one of three modes by which fields are blank. With no ref column, the source
          ' identities come from the target's own table. With a ref column but no from table, a
          ' single cube-level identity is paired with the ref column. With both, identities from
          ' another table are paired with the ref column.
          If String.IsNullOrWhiteSpace(copyItem.RefColumnKeyOrName) Then

              If Not (TryGetColumnIdentity(copyItem.FromColumnKeyOrName, copyItem, targetColumn.Table, True, groupHeaders)) Then
                  Return False
              End If

              'Removes the identities of the target column itself.
              For Each identity As IdentityBase In targetColumn.Identities
                  ' Dropping the target's own identities keeps a column from copying onto itself.
                  ' For example, if the from column resolves to {A, B} and the target column
                  ' carries B, only A remains.
                  groupHeaders.Remove(identity)
              Next

              ' If the from column matched only the target column, nothing is left to copy. The
              ' caller then skips this table, and no message is added here.
              If (groupHeaders.Count = 0) Then
                  Return False
              End If

              fromGroupHeaders = groupHeaders
              Return True
          End If

          If String.IsNullOrWhiteSpace(copyItem.FromTableKeyOrName) Then

              ' The ref column is resolved in the target's table, while the from column is
              ' resolved against the cube rather than any table.
              If Not (TryGetColumnIdentity(copyItem.RefColumnKeyOrName, copyItem, targetColumn.Table, True, refColumnIdentity)) Then
                  Return False
              ElseIf Not (TryGetIdentity(copyItem.FromColumnKeyOrName, copyItem, targetColumn.Cube, True, cubeIdentity)) Then
                  Return False
              End If

              ' A fresh one-element set, so the caller queues exactly one CopyCellValues command
              ' in this mode.
              fromGroupHeaders = New HashSet(Of IdentityBase)()
              fromGroupHeaders.Add(cubeIdentity)
              fromColumnIdentity = refColumnIdentity
              Return True
          End If

          ' With an explicit source table, the from column is resolved inside that table, but the
          ' ref column is still looked up in the target's table.
          If Not (TryFindObjectClassIdentity(copyItem.FromTableKeyOrName, copyItem, targetColumn.Model, True, sourceTable)) Then
              Return False
          End If

          If Not (TryGetColumnIdentity(copyItem.FromColumnKeyOrName, copyItem, sourceTable, True, groupHeaders)) Then
              Return False
          End If

          ' Unlike the lookups above, this call is given no item, and this method adds no message
          ' when it fails.
          If Not (TryGetColumnIdentityInternal(copyItem.RefColumnKeyOrName, targetColumn.Table, refColumnIdentity)) Then
              Return False
          End If

          ' Outputs are assigned only after all three lookups succeed, so a failure leaves the
          ' caller's variables as they were.
          fromTable = sourceTable
          fromGroupHeaders = groupHeaders
          fromColumnIdentity = refColumnIdentity
          Return True
      End Function

#End Region

#Region " Execute SetCellValues"

      ''' <summary>
      ''' Acts only when called for the stage the item belongs to; items for the other stage are
      ''' ignored on this call. Each resolved key that names a class yields commands for that class.
      ''' The group fallback and the final error are decided after the loop.
      ''' </summary>
      Private Sub ExecuteSetCellValues(ByVal setItem As SetCellValuesBasedOnStringValues, ByVal stage As BeforeOrAfter, ByVal commands As List(Of Developer.Core.DataCube.Commands.ModelCommandBase), ByVal currentView As ModelView, ByVal unitDefinitions As Dictionary(Of Developer.Core.Units.UnitType, Developer.Core.Units.UnitDefinitionBase))

          If (setItem.BeforeOrAfterCopy <> stage) Then
              Exit Sub
          End If

          Dim targetTable As Table = Nothing, targetColumnIdentity As IdentityBase = Nothing, findColumnIdentity As IdentityBase = Nothing, targetColumn As ColumnBase = Nothing

          ' GetResultKeys returns a list, so one TargetKeyOrName can lead to several keys, each
          ' tried as an object class below.
          Dim targetItemKeyOrNames As List(Of String) = GetResultKeys(setItem.TargetKeyOrName, setItem.FindColumnKeyOrName, setItem.SetColumnKeyOrName, setItem, currentView)

          Dim setStringCommand As SetCellValuesString

          Dim setBooleanCommand As SetCellValuesBoolean

          Dim setIntegerCommand As SetCellValuesInteger

          Dim setDoubleCommand As SetCellValuesDouble

          Dim setDateCommand As SetCellValuesDate

          Dim setDateTimeCommand As SetCellValuesDateTime

          Dim setTimeOfDayCommand As SetCellValuesTimeOfDay

          Dim canSetCellValues As Boolean

          Dim canFindCellValues As Boolean

          Dim itemFound As Boolean

          Dim setValueAsDouble As Double?

          Dim targetRowGroup As RowGroupBase = Nothing
          Dim dataModel As Model = currentView.Model
          Dim mustBeDisposed As Boolean

          For Each targetItemKeyOrName As String In targetItemKeyOrNames

              ' Once a key matches a class, Target is switched to TableRows on the item itself.
              ' Any later resolution of this item therefore skips the group lookup.
              If (setItem.Target = SetCellValueTarget.Resolve OrElse setItem.Target = SetCellValueTarget.TableRows) Then
                  If (TryFindObjectClassIdentity(targetItemKeyOrName, setItem, dataModel, False, targetTable)) Then

                      setItem.Target = SetCellValueTarget.TableRows

                      setItem.InitTargetDependent()

                      ' itemFound is set even when the class has no rows, so an empty class is
                      ' neither reported nor tried as a group.
                      itemFound = True

                      If (targetTable.Rows.Count > 0) Then

                          canSetCellValues = False

                          ' Both the column identity and the column itself must resolve, or no
                          ' command is made for this key. The loop still moves on to the next key.
                          If (TryGetColumnIdentity(setItem.SetColumnKeyOrName, setItem, targetTable, True, targetColumnIdentity)) Then
                              canSetCellValues = TryFindColumn(targetTable, targetColumnIdentity, setItem, targetColumn)
                          End If

                          If (canSetCellValues) Then
                              ' Without a find column, every row of the table gets the single set
                              ' value.
                              If Not (setItem.HasFindColumn) Then

                                  ' Only the listed column types get a command; any other type
                                  ' falls through with nothing queued. Double and MeasureValue
                                  ' share a branch because both take a unit-converted Double?.
                                  Select Case targetColumn.ColumnType
                                    Case ColumnType.Boolean

                                      setBooleanCommand = New SetCellValuesBoolean(targetColumn, targetTable.Rows, setItem.SetValue.ValueBoolean)
                                      commands.Add(setBooleanCommand)

                                    Case ColumnType.Double, ColumnType.MeasureValue

                                      ' The template number goes through GetUnitConvertedValue
                                      ' with the target column and the unit definitions before it
                                      ' is stored.
                                      setValueAsDouble = GetUnitConvertedValue(setItem.SetValue.ValueDouble, targetColumn, unitDefinitions)

                                      setDoubleCommand = New SetCellValuesDouble(targetColumn, targetTable.Rows, setValueAsDouble)
                                      commands.Add(setDoubleCommand)
                                    Case ColumnType.Integer

                                      setIntegerCommand = New SetCellValuesInteger(targetColumn, targetTable.Rows, setItem.SetValue.ValueInteger)
                                      commands.Add(setIntegerCommand)
                                    Case ColumnType.String

                                      setStringCommand = New SetCellValuesString(targetColumn, targetTable.Rows, setItem.SetValue.ValueString)
                                      commands.Add(setStringCommand)
                                    Case ColumnType.Date

                                      setDateCommand = New SetCellValuesDate(targetColumn, targetTable.Rows, setItem.SetValue.ValueAsDate)
                                      commands.Add(setDateCommand)
                                    Case ColumnType.DateTime

                                      ' Date and DateTime columns both take ValueAsDate; only the
                                      ' command type differs.
                                      setDateTimeCommand = New SetCellValuesDateTime(targetColumn, targetTable.Rows, setItem.SetValue.ValueAsDate)
                                      commands.Add(setDateTimeCommand)
                                    Case ColumnType.TimeOfDay

                                      setTimeOfDayCommand = New SetCellValuesTimeOfDay(targetColumn, targetTable.Rows, setItem.SetValue.ValueTimeOfDay)
                                      commands.Add(setTimeOfDayCommand)
                                  End Select
                                  ' Skips the find branch, since this key is already handled.
                                  Continue For
                              End If

                              canFindCellValues = False

                              ' The find column must resolve and pass TryFindTextColumn before any
                              ' conditional command is made.
                              If (TryGetColumnIdentity(setItem.FindColumnKeyOrName, setItem, targetTable, True, findColumnIdentity)) Then
                                  canFindCellValues = TryFindTextColumn(targetTable, findColumnIdentity, setItem)
                              End If

                              If (canFindCellValues) Then

                                  ' Queues one command per find value, built from the table and
                                  ' the two identities rather than a row list, with the string
                                  ' operator and case setting. For example, two find values
                                  ' against a Boolean column give two SetCellValuesBoolean
                                  ' commands with the same set value.
                                  For Each findValue As String In setItem.FindValues

                                      Select Case targetColumn.ColumnType
                                        Case ColumnType.Boolean

                                          setBooleanCommand = New SetCellValuesBoolean(targetTable, targetColumnIdentity, findColumnIdentity, setItem.FindStringOperatorResolved, setItem.FindCaseSensitiveResolved, findValue, setItem.SetValue.ValueBoolean)
                                          commands.Add(setBooleanCommand)

                                        Case ColumnType.Double, ColumnType.MeasureValue

                                          setValueAsDouble = GetUnitConvertedValue(setItem.SetValue.ValueDouble, targetColumn, unitDefinitions)

                                          setDoubleCommand = New SetCellValuesDouble(targetTable, targetColumnIdentity, findColumnIdentity, setItem.FindStringOperatorResolved, setItem.FindCaseSensitiveResolved, findValue, setValueAsDouble)
                                          commands.Add(setDoubleCommand)
                                        Case ColumnType.Integer

                                          setIntegerCommand = New SetCellValuesInteger(targetTable, targetColumnIdentity, findColumnIdentity, setItem.FindStringOperatorResolved, setItem.FindCaseSensitiveResolved, findValue, setItem.SetValue.ValueInteger)
                                          commands.Add(setIntegerCommand)
                                        Case ColumnType.String

                                          setStringCommand = New SetCellValuesString(targetTable, targetColumnIdentity, findColumnIdentity, setItem.FindStringOperatorResolved, setItem.FindCaseSensitiveResolved, findValue, setItem.SetValue.ValueString)
                                          commands.Add(setStringCommand)
                                        Case ColumnType.Date

                                          setDateCommand = New SetCellValuesDate(targetTable, targetColumnIdentity, findColumnIdentity, setItem.FindStringOperatorResolved, setItem.FindCaseSensitiveResolved, findValue, setItem.SetValue.ValueAsDate)
                                          commands.Add(setDateCommand)
                                        Case ColumnType.DateTime

                                          setDateTimeCommand = New SetCellValuesDateTime(targetTable, targetColumnIdentity, findColumnIdentity, setItem.FindStringOperatorResolved, setItem.FindCaseSensitiveResolved, findValue, setItem.SetValue.ValueAsDate)
                                          commands.Add(setDateTimeCommand)
                                        Case ColumnType.TimeOfDay

                                          setTimeOfDayCommand = New SetCellValuesTimeOfDay(targetTable, targetColumnIdentity, findColumnIdentity, setItem.FindStringOperatorResolved, setItem.FindCaseSensitiveResolved, findValue, setItem.SetValue.ValueTimeOfDay)
                                          commands.Add(setTimeOfDayCommand)
                                      End Select
                                  Next
                              End If
                          End If
                      End If
                  End If
              End If
          Next

          ' The group fallback runs only when no key matched a class. It uses the original
          ' TargetKeyOrName, not the keys from GetResultKeys.
          If Not (itemFound) Then
              If (setItem.Target = SetCellValueTarget.Resolve OrElse setItem.Target = SetCellValueTarget.GroupRows) Then
                  If (TryGetGroupInScope(setItem.TargetKeyOrName, True, unitDefinitions, currentView, targetRowGroup, mustBeDisposed)) Then
                      itemFound = True

                      ' Building commands for the group's rows is left to RunSetCellValuesOnGroup.
                      RunSetCellValuesOnGroup(setItem, targetRowGroup, commands, unitDefinitions)

                  End If
              End If
          End If

          ' Reached when neither a class nor a group matched, or when Target ruled out the path
          ' that could have matched. For example, Target = TableRows with a key that only names a
          ' group ends here.
          If Not (itemFound) Then
              ReportAppError(String.Format("Unknown Object Class or Group: {0}", setItem.TargetKeyOrName), setItem)
          End If
      End Sub

#End Region

#End Region

  End Class
