' Routes commands aimed at a cube, a model or a model view to the code that applies them, and
' reports each applied change through events so that listeners can keep undo stacks. Callers get
' the single shared engine from Create and pass commands to the Do, DoWithUndo or Undo methods for
' the matching level. Each of these leads into one private dispatcher per level, which checks the
' command's runtime type, applies it and sets a local flag when a change took place. After
' dispatch, that flag and the createUndo and redoAction arguments decide whether
' UndoableCommandDone or CommandUndone is raised, carrying the command's Undo and its level. Model
' and view commands share the engine's CommandSimplificator and UndoActionFunctionService, which
' Reset replaces and Close releases.
Imports Belritro.simplebim.Developer.Core.Units
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Query

Namespace Commands
    ''' <summary>
    '''     Provides core data model engine functionality to add, remove or modify items within models.
    ''' </summary>
    ''' <remarks>
    '''     This is the low level internal data model interface which should be used exclusively through the API.
    ''' </remarks>
    Public Class CommandEngine
        ''' <summary>
        ''' Lower-case keywords matched when replacement text is written into Boolean or Logical
        ''' columns. The input is lowered and trimmed before the comparison, so " Yes " matches
        ''' YesText. Boolean columns accept yes/true and no/false, while Logical columns accept only
        ''' true, false and unknown.
        ''' </summary>
        Private Const YesText As String = "yes"
        Private Const TrueText As String = "true"
        Private Const NoText As String = "no"
        Private Const FalseText As String = "false"
        Private Const UnknownText As String = "unknown"

        ''' <summary>
        '''     True if the engine currently is within an undoable scope.
        ''' </summary>
        Private _isUndoScope As Boolean

        ''' <summary>
        ''' Helper passed to the Execute methods of most model data commands and used by
        ''' GetModelTable to resolve a row against a target model. Reset replaces it with a new
        ''' instance, so anything it holds does not survive a reset.
        ''' </summary>
        Private _commandSimplificator As CommandSimplificator

        ''' <summary>
        ''' Service handed to the row group and row view group commands when they execute. Reset
        ''' replaces it and Close sets it to Nothing.
        ''' </summary>
        Private _undoActionFunctionService As UndoActionFunctionService

        ''' <summary>
        '''     The engine instance
        ''' </summary>
        Private Shared _instance As CommandEngine

        ''' <summary>
        ''' Private, so instances come only from Create. Both helpers are built here so the
        ''' dispatchers can pass them to commands from the first call on.
        ''' </summary>
        Private Sub New()
            _commandSimplificator = New CommandSimplificator
            _undoActionFunctionService = New UndoActionFunctionService
        End Sub

        ''' <summary>
        '''     Gets the engine instance
        ''' </summary>
        ''' <returns></returns>
        Public Shared Function Create() As CommandEngine
            ' Creates the instance lazily on the first call; later calls return the same object.
            ' After Close has cleared the shared field, the next call builds a fresh engine with
            ' new helpers and no event subscribers.
            If _instance Is Nothing Then
                _instance = New CommandEngine
            End If
            Return _instance
        End Function

        ''' <summary>
        '''     Resets the command engine to its factory state
        ''' </summary>
        ''' <remarks>
        '''     Use the EngineReset event to reset cube specific system objects to a factory state.
        ''' </remarks>
        Public Sub Reset()
            ' New helper instances discard whatever the previous ones held. The event is raised
            ' afterwards, so listeners that reset their own cube-related state see the engine
            ' already in its fresh state.
            _commandSimplificator = New CommandSimplificator
            _undoActionFunctionService = New UndoActionFunctionService
            RaiseEvent EngineReset(Me, New EventArgs)
        End Sub

        ''' <summary>
        ''' Reflects only the BeginUndoScope and EndUndoScope calls. The dispatchers in this class
        ''' do not read it; whether they raise undo events depends solely on their createUndo and
        ''' redoAction arguments.
        ''' </summary>
        Public ReadOnly Property IsInUndoScope As Boolean
            Get
                Return _isUndoScope
            End Get
        End Property

        ''' <summary>
        ''' Sets the flag and raises EnterUndoScope on every call, even when a scope is already
        ''' open. Nested Begin calls therefore each notify listeners, while a single EndUndoScope
        ''' closes the scope.
        ''' </summary>
        Public Sub BeginUndoScope()
            _isUndoScope = True
            RaiseEvent EnterUndoScope(Me, New EventArgs)
        End Sub

        Public Sub EndUndoScope()
            ' Returns early when no scope is open, so ExitUndoScope fires at most once per opened
            ' scope, however often EndUndoScope is called.
            If _isUndoScope = False Then Exit Sub
            _isUndoScope = False
            RaiseEvent ExitUndoScope(Me, New EventArgs)
        End Sub

#Region "Cube"

        ''' <summary>
        ''' Narrows a mixed command list to cube commands and drops model and view commands without
        ''' notice. It then delegates to the typed overload, which keeps the original order.
        ''' </summary>
        Public Sub DoCubeCommands(ByVal cube As Cube, ByVal commands As IEnumerable(Of CommandBase))
            Dim cubeCommands As New List(Of CubeCommandBase)

            For Each command As CommandBase In commands
                If TypeOf command Is CubeCommandBase Then
                    cubeCommands.Add(DirectCast(command, CubeCommandBase))
                End If
            Next
            DoCubeCommands(cube, cubeCommands)
        End Sub

        ''' <summary>
        ''' Runs each command separately with createUndo and redoAction both False, so no undo
        ''' events are raised for any of them.
        ''' </summary>
        Public Sub DoCubeCommands(ByVal cube As Cube, ByVal commands As IEnumerable(Of CubeCommandBase))
            For Each command As CubeCommandBase In commands
                DoCubeCommand_internal(cube, command, False, False)
            Next
        End Sub

        Public Sub DoCubeCommand(ByVal cube As Cube, ByVal command As CubeCommandBase)
            DoCubeCommand_internal(cube, command, False, False)
        End Sub

        ''' <summary>
        ''' With createUndo True, UndoableCommandDone fires after an applied change, but only when
        ''' the command reports IsUndoable.
        ''' </summary>
        Public Sub DoCubeCommandWithUndo(ByVal cube As Cube, ByVal command As CubeCommandBase)
            DoCubeCommand_internal(cube, command, True, False)
        End Sub

        ''' <summary>
        ''' Runs the given command, normally the Undo of an earlier one, with redoAction True. At
        ''' cube level this raises CommandUndone whenever the command's branch reports a change.
        ''' </summary>
        Public Sub UndoCubeCommand(ByVal cube As Cube, ByVal command As CubeCommandBase)
            DoCubeCommand_internal(cube, command, False, True)
        End Sub

        ''' <summary>
        ''' Dispatches on the runtime type of the command. The first matching branch wins, and a
        ''' type not listed leaves executeCommand False, so the command does nothing and raises no
        ''' event.
        ''' </summary>
        Private Sub DoCubeCommand_internal(ByVal cube As Cube, ByVal command As CubeCommandBase, ByVal createUndo As Boolean, ByVal redoAction As Boolean)
            Dim executeCommand As Boolean
            Dim identity As IdentityBase

            If TypeOf command Is AddIdentificationSource Then
                '   Identification source
                Dim addSourceCommand As AddIdentificationSource = DirectCast(command, AddIdentificationSource)
                ' Adding is idempotent per SourceKey. A second AddIdentificationSource with the
                ' same key changes nothing and raises no event.
                If cube.IdentificationSources.Contains(addSourceCommand.SourceKey) = False Then
                    cube.IdentificationSources.Add(addSourceCommand.SourceKey, addSourceCommand.Name, addSourceCommand.SemanticLevel, addSourceCommand.SourceReference, addSourceCommand.IdentificationReferenceBase)
                    executeCommand = True
                End If
            ElseIf TypeOf command Is AddIdentity Then
                '   Identity
                Dim addIdentityCommand As AddIdentity = DirectCast(command, AddIdentity)
                ' Semantic identities are registered together with their source and definition
                ' reference; non-semantic ones get only key value, name and description. Both
                ' forms count as an applied change.
                If addIdentityCommand.IsSemantic Then
                    identity = cube.Identities.Add(addIdentityCommand.SourceKeyValue, addIdentityCommand.Name, addIdentityCommand.Description, addIdentityCommand.Source, addIdentityCommand.DefinitionReference)
                    executeCommand = True
                Else
                    identity = cube.Identities.Add(addIdentityCommand.SourceKeyValue, addIdentityCommand.Name, addIdentityCommand.Description)
                    executeCommand = True
                End If
            ElseIf TypeOf command Is AddIdentityMetadata Then
                '   Metadata (addition)
                Dim addIdentityMetadataCommand As AddIdentityMetadata = DirectCast(command, AddIdentityMetadata)
                ' Counts as a change even when the key already held the same value, so an undo
                ' event still follows when one is requested.
                addIdentityMetadataCommand.Identity.Metadata.SetItem(addIdentityMetadataCommand.Key, addIdentityMetadataCommand.Value)
                executeCommand = True
            ElseIf TypeOf command Is ClearIdentityMetadata Then
                '   Metadata (clear)
                Dim clearIdentityMetadataCommand As ClearIdentityMetadata = DirectCast(command, ClearIdentityMetadata)
                ' Clearing counts as a change even when the metadata was already empty.
                clearIdentityMetadataCommand.Identity.Metadata.ClearItems()
                executeCommand = True
            End If

            ' redoAction is checked before createUndo. A redone command always reports
            ' CommandUndone here, and UndoableCommandDone is used only on the normal path.
            If executeCommand = True Then
                If redoAction = True Then
                    '   Command that has been redone by the engine
                    RaiseEvent CommandUndone(Me, New CommandUndoneEventArgs(CommandLevel.Cube, command.Undo))
                ElseIf createUndo = True Then
                    ' A command that is not undoable is still applied; it just produces no stack
                    ' entry.
                    If command.IsUndoable Then
                        RaiseEvent UndoableCommandDone(Me, New UndoableCommandDoneEventArgs(CommandLevel.Cube, command.Undo))
                    End If
                End If
            End If
        End Sub

#End Region

#Region "Model"

        ''' <summary>
        ''' Overloads that take a mixed CommandBase list keep only ModelCommandBase items, then hand
        ''' them to the typed internal overload with the chosen createUndo value.
        ''' </summary>
        Public Sub DoModelCommands(ByVal model As Model, ByVal commands As IEnumerable(Of CommandBase))
            DoModelCommandsInternal(model, commands, False)
        End Sub

        ''' <summary>
        ''' Same filtering as DoModelCommands, but every applied undoable command raises
        ''' UndoableCommandDone.
        ''' </summary>
        Public Sub DoModelCommandsWithUndo(ByVal model As Model, ByVal commands As IEnumerable(Of CommandBase))
            DoModelCommandsInternal(model, commands, True)
        End Sub

        ''' <summary>
        ''' Narrows a mixed list to model commands and passes the createUndo choice on unchanged, so
        ''' undo handling is the same as when a typed list is given.
        ''' </summary>
        Public Sub DoModelCommandsInternal(ByVal model As Model, ByVal commands As IEnumerable(Of CommandBase), ByVal createUndo As Boolean)
            Dim modelSchemaCommands As New List(Of ModelCommandBase)

            For Each command As CommandBase In commands
                If TypeOf command Is ModelCommandBase Then
                    modelSchemaCommands.Add(DirectCast(command, ModelCommandBase))
                End If
            Next
            DoModelCommandsInternal(model, modelSchemaCommands, createUndo)
        End Sub

        Public Sub DoModelCommands(ByVal model As Model, ByVal commands As IEnumerable(Of ModelCommandBase))
            DoModelCommandsInternal(model, commands, False)
        End Sub

        Public Sub DoModelCommandsWithUndo(ByVal model As Model, ByVal commands As IEnumerable(Of ModelCommandBase))
            DoModelCommandsInternal(model, commands, True)
        End Sub

        ''' <summary>
        ''' Makes two passes over the same enumerable: first every schema command, then every data
        ''' command, so schema commands run before data commands whatever their position in the
        ''' list. For example, the list [SetCellValues, AddColumn] runs AddColumn first. Commands
        ''' that are neither ModelSchemaCommandBase nor ModelDataCommandBase are not run by this
        ''' method. Because the sequence is enumerated twice, it must yield the same items both
        ''' times.
        ''' </summary>
        Public Sub DoModelCommandsInternal(ByVal model As Model, ByVal commands As IEnumerable(Of ModelCommandBase), ByVal createUndo As Boolean)
            For Each command As ModelCommandBase In commands
                If TypeOf command Is ModelSchemaCommandBase Then
                    DoModelCommand_internal(model, command, createUndo, False)
                End If
            Next
            For Each command As ModelCommandBase In commands
                If TypeOf command Is ModelDataCommandBase Then
                    DoModelCommand_internal(model, command, createUndo, False)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Single command without undo events: createUndo and redoAction are both False.
        ''' </summary>
        Public Sub DoModelCommand(ByVal model As Model, ByVal command As ModelCommandBase)
            DoModelCommand_internal(model, command, False, False)
        End Sub

        ''' <summary>
        ''' Single command that raises UndoableCommandDone after an applied change if the command is
        ''' undoable.
        ''' </summary>
        Public Sub DoModelCommandWithUndo(ByVal model As Model, ByVal command As ModelCommandBase)
            DoModelCommand_internal(model, command, True, False)
        End Sub

        ''' <summary>
        ''' Undo path at model level: createUndo and redoAction are both True, so CommandUndone
        ''' fires after an applied change.
        ''' </summary>
        Public Sub UndoModelCommand(ByVal model As Model, ByVal command As ModelCommandBase)
            DoModelCommand_internal(model, command, True, True)
        End Sub

        ''' <summary>
        ''' Applies one model command chosen by runtime type. Most branches first rebind the
        ''' command's table with ResolveTable so that a command built against a table that has since
        ''' been disposed acts on the table with the same key in the target model. The command then
        ''' executes itself and returns whether anything changed. A few branches change identities
        ''' or classifications directly.
        ''' </summary>
        Private Sub DoModelCommand_internal(ByVal model As Model, ByVal command As ModelCommandBase, ByVal createUndo As Boolean, ByVal redoAction As Boolean)
            Dim executeCommand As Boolean
            ' Receives the replacement text produced by TryGetNewCellValue in the string
            ' replacement branch. It stays Nothing for every other command type.
            Dim newCellValue As String = Nothing

            If TypeOf command Is ModelCommandGroup Then
                '   Command group
                Dim groupCommand As ModelCommandGroup = DirectCast(command, ModelCommandGroup)
                '   Execute sub commands
                For Each subCommand As CommandBase In groupCommand.Commands
                    ' Sub commands run with createUndo False and redoAction True. The redo branch
                    ' raises an event only when createUndo is also True, so sub commands raise
                    ' nothing themselves and the group as a whole raises at most one event with
                    ' its own Undo. View sub commands act on the ModelView they carry, not on the
                    ' model passed in, and sub commands of any other level are skipped.
                    If TypeOf subCommand Is ModelCommandBase Then
                        DoModelCommand_internal(model, DirectCast(subCommand, ModelCommandBase), False, True)
                    ElseIf TypeOf subCommand Is ModelViewCommandBase Then
                        DoModelViewCommand_internal(DirectCast(subCommand, ModelViewCommandBase).ModelView, DirectCast(subCommand, ModelViewCommandBase), False, True)
                    End If
                Next
                ' A group counts as applied even if none of its sub commands changed anything.
                executeCommand = True
            ElseIf TypeOf command Is AddColumn Then
                '   Add column
                With DirectCast(command, AddColumn)
                    ' The column is added only when its identity key is missing, so a repeated
                    ' AddColumn leaves the table as it is.
                    If .Table.Columns.Contains(.ColumnIdentity.Key) = False Then
                        .RebindTable(ResolveTable(.Table, model))
                        ' Measure value columns are created from a unit type instead of a column
                        ' type, and the result is cast to MeasureValueColumnBase so a unit
                        ' override can be applied.
                        If .ColumnType = ColumnType.MeasureValue Then
                            '   Add property
                            Dim measureValueColumn As MeasureValueColumnBase = DirectCast(.Table.Columns.Add(.ColumnIdentity, .ColumnUnitType, .ColumnAggregationType), MeasureValueColumnBase)
                            ' An empty symbol keeps the unit type's default unit. A symbol that
                            ' UnitUtility cannot resolve is ignored rather than raising an error.
                            If String.IsNullOrEmpty(.ColumnUnitSymbol) = False Then
                                '   Set unit override with regards to the unit symbol selected
                                Dim unitDefinition As UnitDefinitionBase = Application.UnitUtility.GetUnitDefinition(.ColumnUnitSymbol)
                                If unitDefinition IsNot Nothing Then
                                    measureValueColumn.SetUnitOverride(unitDefinition)
                                End If
                            End If
                        Else
                            .Table.Columns.Add(.ColumnIdentity, .ColumnType, .ColumnAggregationType)
                        End If
                    End If
                End With
            ElseIf TypeOf command Is ConvertColumn Then
                '   Convert column
                Dim convertCommand As ConvertColumn = DirectCast(command, ConvertColumn)
                ' Conversion needs no simplificator. Its own result decides whether an event
                ' follows.
                convertCommand.RebindTable(ResolveTable(convertCommand.Table, model))
                executeCommand = convertCommand.Execute()
            ElseIf TypeOf command Is AddColumnClassification Then
                '   Add classifications to a column
                Dim propertyClassificationCommand As AddColumnClassification = DirectCast(command, AddColumnClassification)
                '   Add classification semantics to column
                propertyClassificationCommand.Column.Classifications.Add(propertyClassificationCommand.Classification)
            ElseIf TypeOf command Is SwapColumns Then
                '   Swap columns
                Dim swapCommand As SwapColumns = DirectCast(command, SwapColumns)
                ' Both checks run before rebinding. An invalid or unswappable command is skipped
                ' and reports no change.
                If swapCommand.IsValid AndAlso swapCommand.CanSwap Then
                    swapCommand.RebindTable(ResolveTable(swapCommand.Table, model))
                    executeCommand = swapCommand.Execute(_commandSimplificator)
                End If
            ElseIf TypeOf command Is SetCellValuesBase Then
                '   Set cell values
                Dim setCellValuesCommand As SetCellValuesBase = DirectCast(command, SetCellValuesBase)
                ' Every SetCellValuesBase subtype goes through this branch and relies on its own
                ' Execute to apply and report the change.
                setCellValuesCommand.RebindTable(ResolveTable(setCellValuesCommand.Table, model))
                executeCommand = setCellValuesCommand.Execute(_commandSimplificator)
            ElseIf TypeOf command Is ReplaceCellValuesBase Then
                '   Replace cell values
                Dim replaceCommand As ReplaceCellValuesBase = DirectCast(command, ReplaceCellValuesBase)
                If TypeOf replaceCommand Is ReplaceCellValuesString Then
                    Dim replaceStringCommand As ReplaceCellValuesString = DirectCast(replaceCommand, ReplaceCellValuesString)
                    Dim propertyColumn As ColumnBase
                    Dim cellConditionColumnCell As Cell
                    Dim tableRow As Row
                    Dim propertyColumnType As ColumnType
                    Dim oldCellValue As String
                    Dim intValue As Integer
                    Dim doubleValue As Double

                    ' Rebinding happens before row selection, so the queries and the writes below
                    ' all use the resolved table.
                    replaceCommand.RebindTable(ResolveTable(replaceCommand.Table, model))

                    '   Retrieve rows to be affected by the cell value replacement
                    Dim rowCollection As New RowCollection
                    ' Rows are chosen in one of three ways. Regular expression operators scan the
                    ' command's ActualRows. Otherwise, when the command carries explicit rows, the
                    ' string query is narrowed to those rows. Otherwise the whole table is
                    ' queried. If none of these applies, rowCollection stays empty and nothing is
                    ' replaced.
                    If replaceStringCommand.CellReplaceOperator = ReplaceCellValueStringOperator.RegularExpression Or replaceStringCommand.CellReplaceOperator = ReplaceCellValueStringOperator.RegularExpressionInverse Then
                        propertyColumn = replaceCommand.Table.Columns(replaceCommand.RowQueryColumnIdentity.Key)
                        ' Regular expression selection works only on single-valued string columns;
                        ' for any other column no rows are selected. Rows whose condition cell is
                        ' empty are skipped before matching, and the match is case sensitive.
                        If propertyColumn.ColumnType = ColumnType.String AndAlso propertyColumn.AggregationType = AggregationType.Single Then
                            For Each tableRow In replaceStringCommand.ActualRows
                                cellConditionColumnCell = tableRow.Cells(propertyColumn.Key)
                                If cellConditionColumnCell.HasNonEmptyValue AndAlso Engine.ResolveStringMatch(DirectCast(cellConditionColumnCell.Value, StringValue).Value, StringOperator.Match, True, replaceStringCommand.RowQuerySearchValue) Then
                                    rowCollection.Add(tableRow)
                                End If
                            Next
                        End If
                    ElseIf replaceStringCommand.HasRows Then
                        ' An explicit but empty row set selects nothing rather than falling back
                        ' to the whole table.
                        If replaceCommand.ActualRows.Count > 0 Then
                            rowCollection = FilterAffectedRows(replaceCommand.Table, replaceCommand.ActualRows, replaceCommand.RowQueryColumnIdentity, replaceStringCommand.RowQueryOperator, replaceStringCommand.RowQueryCaseSensitive, replaceStringCommand.RowQuerySearchValue)
                        End If
                    ElseIf replaceCommand.Table.Rows.Count > 0 Then
                        ' Reached only for a table with at least one row, so an empty table skips
                        ' the query entirely.
                        rowCollection = QueryAffectedRows(replaceCommand.Table, replaceCommand.RowQueryColumnIdentity, replaceStringCommand.RowQueryOperator, replaceStringCommand.RowQueryCaseSensitive, replaceStringCommand.RowQuerySearchValue)
                    End If

                    '   Set the new cell values throughout the affected cells
                    If rowCollection.Count > 0 Then
                        ' The column written may differ from the one used to select rows:
                        ' selection uses RowQueryColumnIdentity, while writing uses
                        ' CellReplaceColumnIdentity.
                        propertyColumn = replaceCommand.Table.Columns(replaceCommand.CellReplaceColumnIdentity.Key)
                        For Each tableRow In rowCollection
                            cellConditionColumnCell = tableRow.Cells(propertyColumn.Key)
                            propertyColumnType = propertyColumn.ColumnType
                            ' String columns go through TryGetNewCellValue with the old text,
                            ' which is an empty string when the cell has no value. If the command
                            ' declines, the cell is left untouched. A null or empty result removes
                            ' the cell instead of storing an empty string.
                            If propertyColumnType = ColumnType.String Then
                                '   Replace string value
                                If cellConditionColumnCell.HasValue Then
                                    oldCellValue = DirectCast(cellConditionColumnCell.Value, StringValue).Value
                                Else
                                    oldCellValue = String.Empty
                                End If
                                If replaceStringCommand.TryGetNewCellValue(oldCellValue, newCellValue) Then
                                    If String.IsNullOrEmpty(newCellValue) Then
                                        ' Writes go through the table's row lookup by key value,
                                        ' so they land on the rows of the rebound table.
                                        replaceCommand.Table.Rows(tableRow.KeyValue).Cells.Remove(propertyColumn.Key)
                                    Else
                                        replaceCommand.Table.Rows(tableRow.KeyValue).Cells.Add(propertyColumn.Key, newCellValue)
                                    End If
                                End If
                            ElseIf String.IsNullOrWhiteSpace(replaceStringCommand.CellReplaceValue) Then
                                '   Remove any attributed values
                                replaceCommand.Table.Rows(tableRow.KeyValue).Cells.Remove(propertyColumn.Key)
                            Else
                                '   Replace actual non string value
                                Select Case propertyColumn.ColumnType
                                    ' String columns are handled above, and reference columns are
                                    ' never written from text.
                                    Case ColumnType.String, ColumnType.Reference, ColumnType.ReferencedBy
                                        '   Not replaced
                                    Case ColumnType.Integer
                                        ' Text is parsed for the target type, and text that does
                                        ' not parse leaves the cell unchanged. For example, "12"
                                        ' writes 12 to an Integer column, while "12.5" fails
                                        ' Integer parsing and is skipped.
                                        If Integer.TryParse(replaceStringCommand.CellReplaceValue, intValue) Then
                                            replaceCommand.Table.Rows(tableRow.KeyValue).Cells.Add(propertyColumn.Key, intValue)
                                        End If
                                    Case ColumnType.Double
                                        ' Double.TryParse uses the current culture, so the decimal
                                        ' separator the replacement text needs depends on it.
                                        If Double.TryParse(replaceStringCommand.CellReplaceValue, doubleValue) Then
                                            replaceCommand.Table.Rows(tableRow.KeyValue).Cells.Add(propertyColumn.Key, doubleValue)
                                        End If
                                    Case ColumnType.MeasureValue
                                        '   Replace measured value
                                        If Double.TryParse(replaceStringCommand.CellReplaceValue, doubleValue) Then
                                            ' The measure value is built from the bare number; no
                                            ' unit is read from the replacement text.
                                            replaceCommand.Table.Rows(tableRow.KeyValue).Cells.Add(propertyColumn.Key, New MeasureValue(doubleValue))
                                        End If
                                    Case ColumnType.Boolean
                                        ' Example: " TRUE " lowers and trims to "true" and stores
                                        ' True. Any other word, such as "maybe", matches no case
                                        ' and leaves the cell as it was.
                                        Select Case replaceStringCommand.CellReplaceValue.ToLower.Trim
                                            Case YesText, TrueText
                                                replaceCommand.Table.Rows(tableRow.KeyValue).Cells.Add(propertyColumn.Key, True)
                                            Case NoText, FalseText
                                                replaceCommand.Table.Rows(tableRow.KeyValue).Cells.Add(propertyColumn.Key, False)
                                        End Select
                                    Case ColumnType.Logical
                                        ' Logical columns accept only true, false and unknown; yes
                                        ' and no leave the cell unchanged here.
                                        Select Case replaceStringCommand.CellReplaceValue.ToLower.Trim
                                            Case TrueText
                                                replaceCommand.Table.Rows(tableRow.KeyValue).Cells.Add(propertyColumn.Key, LogicalType.True)
                                            Case FalseText
                                                replaceCommand.Table.Rows(tableRow.KeyValue).Cells.Add(propertyColumn.Key, LogicalType.False)
                                            Case UnknownText
                                                replaceCommand.Table.Rows(tableRow.KeyValue).Cells.Add(propertyColumn.Key, LogicalType.Unknown)
                                        End Select
                                End Select
                            End If
                        Next
                    End If
                End If
            ElseIf TypeOf command Is CopyCellValues Then
                '   Copy cell values from one column to another
                Dim copyCellValuesCommand As CopyCellValues = DirectCast(command, CopyCellValues)
                ' An invalid copy command is skipped before rebinding and reports no change.
                If copyCellValuesCommand.IsValid Then
                    copyCellValuesCommand.RebindTable(ResolveTable(copyCellValuesCommand.Table, model))
                    executeCommand = copyCellValuesCommand.Execute(_commandSimplificator)
                End If
            ElseIf TypeOf command Is CopyGroupValues Then
                '   Copy value for all cells of the same group as the source cell
                Dim copyGroupValuesCommand As CopyGroupValues = DirectCast(command, CopyGroupValues)
                ' Validity is checked first, as for CopyCellValues, so an invalid command neither
                ' rebinds nor executes.
                If copyGroupValuesCommand.IsValid Then
                    copyGroupValuesCommand.RebindTable(ResolveTable(copyGroupValuesCommand.Table, model))
                    executeCommand = copyGroupValuesCommand.Execute(_commandSimplificator)
                End If
            ElseIf TypeOf command Is AddTableIdentity Then
                '   Add table identity
                Dim addTableIdentityCommand As AddTableIdentity = DirectCast(command, AddTableIdentity)
                ' Table identities are added directly to the command's table, without rebinding it
                ' to the model.
                addTableIdentityCommand.Table.Identities.Add(addTableIdentityCommand.Identity)
            ElseIf TypeOf command Is AddColumnIdentity Then
                '   Add property identity
                Dim propertyColumnCommand As AddColumnIdentity = DirectCast(command, AddColumnIdentity)
                '   Add identity semantics to column
                propertyColumnCommand.Column.Identities.Add(propertyColumnCommand.Identity)
            ElseIf TypeOf command Is AddActorsToModelRow Then
                '   Add actors to a model row
                Dim addActorsCommand As AddActorsToModelRow = DirectCast(command, AddActorsToModelRow)
                ' Rebinds the command's table to the model before the actors are added through the
                ' simplificator.
                addActorsCommand.RebindTable(ResolveTable(addActorsCommand.Table, model))
                executeCommand = addActorsCommand.Execute(_commandSimplificator)
            ElseIf TypeOf command Is RemoveActorsFromModelRow Then
                '   Remove actors from a model row
                Dim removeActorsCommand As RemoveActorsFromModelRow = DirectCast(command, RemoveActorsFromModelRow)
                GetModelTable(removeActorsCommand.Row, model)
                executeCommand = removeActorsCommand.Execute(_commandSimplificator)
            ElseIf TypeOf command Is AddRowToModelTable Then
                '   Add row to model table
                Dim addRowCommand As AddRowToModelTable = DirectCast(command, AddRowToModelTable)
                ' Rebinds the table before executing, so the new row goes into the table instance
                ' that belongs to the target model.
                addRowCommand.RebindTable(ResolveTable(addRowCommand.Table, model))
                executeCommand = addRowCommand.Execute(_commandSimplificator)
            ElseIf TypeOf command Is RemoveRowFromModelTable Then
                '   Remove row from model table
                Dim removeRowCommand As RemoveRowFromModelTable = DirectCast(command, RemoveRowFromModelTable)
                GetModelTable(removeRowCommand.Row, model)
                executeCommand = removeRowCommand.Execute(_commandSimplificator)
            ElseIf TypeOf command Is AddRowGroup Then
                '   Add rows group
                executeCommand = DirectCast(command, AddRowGroup).Execute(_undoActionFunctionService)
            ElseIf TypeOf command Is AddRowUngrouped Then
                '   Add row
                executeCommand = DirectCast(command, AddRowUngrouped).Execute(_undoActionFunctionService)
            ElseIf TypeOf command Is RemoveRowGroup Then
                '   Remove rows group
                executeCommand = DirectCast(command, RemoveRowGroup).Execute(_undoActionFunctionService)
            ElseIf TypeOf command Is AddRowsToRowGroup Then
                '   Add rows to an existing rows group
                executeCommand = DirectCast(command, AddRowsToRowGroup).Execute(_undoActionFunctionService, _commandSimplificator)
            ElseIf TypeOf command Is RemoveRowsFromRowGroup Then
                '   Remove rows from an existing rows group
                executeCommand = DirectCast(command, RemoveRowsFromRowGroup).Execute(_undoActionFunctionService, _commandSimplificator)
            ElseIf TypeOf command Is SetRowGroupName Then
                '   Set rows group name
                executeCommand = DirectCast(command, SetRowGroupName).Execute(_undoActionFunctionService)
            ElseIf TypeOf command Is SetRowGroupCollectRowsFromChildGroups Then
                '   Set rows group CollectRowsFromChildGroup property
                executeCommand = DirectCast(command, SetRowGroupCollectRowsFromChildGroups).Execute(_undoActionFunctionService)
            ElseIf TypeOf command Is SetRowGroupClassification Then
                '   Set rows classification
                executeCommand = DirectCast(command, SetRowGroupClassification).Execute(_undoActionFunctionService)
            ElseIf TypeOf command Is SetRowGroupPropertyValue Then
                '   Set rows group value for property
                executeCommand = DirectCast(command, SetRowGroupPropertyValue).Execute(_undoActionFunctionService)
            ElseIf TypeOf command Is AddPropertyToRowGroup Then
                '   Add property to row group
                executeCommand = DirectCast(command, AddPropertyToRowGroup).Execute(_undoActionFunctionService)
            ElseIf TypeOf command Is RemovePropertyFromRowGroup Then
                '   Remove property from row group
                executeCommand = DirectCast(command, RemovePropertyFromRowGroup).Execute(_undoActionFunctionService)
            End If

            ' At model level both branches depend on createUndo. A redo raises CommandUndone only
            ' when createUndo is True, while a normal run raises UndoableCommandDone only for
            ' undoable commands.
            If executeCommand = True Then
                If redoAction = True Then
                    '   Command that has been redone by the engine
                    If createUndo = True Then
                        RaiseEvent CommandUndone(Me, New CommandUndoneEventArgs(CommandLevel.Model, command.Undo))
                    End If
                ElseIf createUndo = True Then
                    If command.IsUndoable Then
                        RaiseEvent UndoableCommandDone(Me, New UndoableCommandDoneEventArgs(CommandLevel.Model, command.Undo))
                    End If
                End If
            End If
        End Sub

#End Region

#Region "Model view"

        ''' <summary>
        ''' Keeps only ModelViewCommandBase items from a mixed list and runs them in order without
        ''' undo events.
        ''' </summary>
        Public Sub DoModelViewCommands(ByVal modelView As ModelView, ByVal commands As IEnumerable(Of CommandBase))
            Dim modelViewCommands As New List(Of ModelViewCommandBase)

            For Each command As CommandBase In commands
                If TypeOf command Is ModelViewCommandBase Then
                    modelViewCommands.Add(DirectCast(command, ModelViewCommandBase))
                End If
            Next
            DoModelViewCommands(modelView, modelViewCommands)
        End Sub

        ''' <summary>
        ''' Each command runs with createUndo and redoAction False, so no undo events are raised.
        ''' </summary>
        Public Sub DoModelViewCommands(ByVal modelView As ModelView, ByVal commands As IEnumerable(Of ModelViewCommandBase))
            For Each command As ModelViewCommandBase In commands
                DoModelViewCommand_internal(modelView, command, False, False)
            Next
        End Sub

        Public Sub DoModelViewCommand(ByVal modelView As ModelView, ByVal command As ModelViewCommandBase)
            DoModelViewCommand_internal(modelView, command, False, False)
        End Sub

        ''' <summary>
        ''' Raises UndoableCommandDone after an applied change if the command is undoable.
        ''' </summary>
        Public Sub DoModelViewCommandWithUndo(ByVal modelView As ModelView, ByVal command As ModelViewCommandBase)
            DoModelViewCommand_internal(modelView, command, True, False)
        End Sub

        ''' <summary>
        ''' Undo path at view level: both flags are True, so CommandUndone fires after an applied
        ''' change.
        ''' </summary>
        Public Sub UndoModelViewCommand(ByVal modelView As ModelView, ByVal command As ModelViewCommandBase)
            DoModelViewCommand_internal(modelView, command, True, True)
        End Sub

        ''' <summary>
        ''' Applies one view command chosen by runtime type. Table classification commands act on
        ''' the modelView argument; the other commands act on the targets they carry, and most
        ''' return their own success flag.
        ''' </summary>
        Private Sub DoModelViewCommand_internal(ByVal modelView As ModelView, ByVal command As ModelViewCommandBase, ByVal createUndo As Boolean, ByVal redoAction As Boolean)
            Dim executeCommand As Boolean

            If TypeOf command Is ModelViewCommandGroup Then
                '   Command group
                Dim groupCommand As ModelViewCommandGroup = DirectCast(command, ModelViewCommandGroup)
                '   Execute sub commands
                For Each subCommand As ModelViewCommandBase In groupCommand.Commands
                    ' Sub commands run with createUndo False and redoAction True, so they raise no
                    ' events themselves and only the group's own Undo is reported.
                    DoModelViewCommand_internal(modelView, subCommand, False, True)
                Next
                ' A group counts as applied even if none of its sub commands changed anything.
                executeCommand = True
            ElseIf TypeOf command Is AddTableViewClassification Then
                '   Add classification to table view
                Dim addTableCommand As AddTableViewClassification = DirectCast(command, AddTableViewClassification)
                ' The Boolean result of Add decides whether an undo event follows.
                executeCommand = modelView.TableClassifications.Add(addTableCommand.Classification, addTableCommand.Table)
            ElseIf TypeOf command Is RemoveTableViewClassification Then
                '   Remove classification from table view
                Dim removeTableCommand As RemoveTableViewClassification = DirectCast(command, RemoveTableViewClassification)
                ' As with Add, the Boolean result of Remove decides whether an undo event follows.
                executeCommand = modelView.TableClassifications.Remove(removeTableCommand.Classification, removeTableCommand.Table)
            ElseIf TypeOf command Is AddColumnViewClassification Then
                '   Add classification to column view
                Dim addColumnCommand As AddColumnViewClassification = DirectCast(command, AddColumnViewClassification)
                executeCommand = addColumnCommand.Execute()
            ElseIf TypeOf command Is RemoveColumnViewClassification Then
                '   Remove classification from column view
                Dim removeColumnCommand As RemoveColumnViewClassification = DirectCast(command, RemoveColumnViewClassification)
                executeCommand = removeColumnCommand.Execute()
            ElseIf TypeOf command Is AddRowViewClassification Then
                '   Add classification to row view
                Dim addRowCommand As AddRowViewClassification = DirectCast(command, AddRowViewClassification)
                executeCommand = addRowCommand.Execute()
            ElseIf TypeOf command Is RemoveRowViewClassification Then
                '   Remove classification from row view
                Dim removeRowCommand As RemoveRowViewClassification = DirectCast(command, RemoveRowViewClassification)
                executeCommand = removeRowCommand.Execute()
            ElseIf TypeOf command Is SetRowViewAppearance Then
                '   Set row view appearance
                Dim appearanceCommand As SetRowViewAppearance = DirectCast(command, SetRowViewAppearance)
                executeCommand = appearanceCommand.Execute()
            ElseIf TypeOf command Is SetDefaultTableViewIdentity Then
                '   Set default table view identity
                Dim setTableViewIdentity As SetDefaultTableViewIdentity
                setTableViewIdentity = DirectCast(command, SetDefaultTableViewIdentity)
                setTableViewIdentity.Table.SetDefaultIdentity(setTableViewIdentity.Identity)
            ElseIf TypeOf command Is SetDefaultColumnViewIdentity Then
                '   Set default column view identity
                Dim setColumnViewIdentity As SetDefaultColumnViewIdentity
                setColumnViewIdentity = DirectCast(command, SetDefaultColumnViewIdentity)
                setColumnViewIdentity.Column.SetDefaultIdentity(setColumnViewIdentity.Identity)
            ElseIf TypeOf command Is AddInScopeRowViewGroups Then
                '   Add row view groups
                executeCommand = DirectCast(command, AddInScopeRowViewGroups).Execute(_undoActionFunctionService)
            ElseIf TypeOf command Is RemoveInScopeRowViewGroups Then
                '   Remove row view groups
                executeCommand = DirectCast(command, RemoveInScopeRowViewGroups).Execute(_undoActionFunctionService)
            ElseIf TypeOf command Is AddFilteredInRowViewGroups Then
                '   Add filtered-in row view groups
                executeCommand = DirectCast(command, AddFilteredInRowViewGroups).Execute(_undoActionFunctionService)
            ElseIf TypeOf command Is RemoveFilteredInRowViewGroups Then
                '   Remove filtered-in row view groups
                executeCommand = DirectCast(command, RemoveFilteredInRowViewGroups).Execute(_undoActionFunctionService)
            End If

            ' Same rules as at model level: a redo needs createUndo to raise CommandUndone, and a
            ' normal run needs IsUndoable to raise UndoableCommandDone.
            If executeCommand = True Then
                If redoAction = True Then
                    '   Command that has been redone by the engine
                    If createUndo = True Then
                        RaiseEvent CommandUndone(Me, New CommandUndoneEventArgs(CommandLevel.ModelView, command.Undo))
                    End If
                ElseIf createUndo = True Then
                    If command.IsUndoable Then
                        RaiseEvent UndoableCommandDone(Me, New UndoableCommandDoneEventArgs(CommandLevel.ModelView, command.Undo))
                    End If
                End If
            End If
        End Sub

#End Region

#Region "Helpers"

#Region "Table"

        ''' <summary>
        '''     Retrieves the table instance from a model to be bound to a row instance.
        ''' </summary>
        ''' <param name="row">The row instance to be bound to a table instance from the model provided.</param>
        ''' <param name="model">The model used to retrieve the table instance.</param>
        ''' <returns>The interconnected table instance.</returns>
        ''' <remarks>This method is used to remap a given table instance to a target model</remarks>
        Private Function GetModelTable(ByVal row As Row, ByVal model As Model) As Table
            ' Resolves the row to its counterpart in the model through the simplificator, then
            ' resolves that row's table with ResolveTable.
            Return ResolveTable(_commandSimplificator.ResolveRow(row, model).Table, model)
        End Function

        Private Function ResolveTable(ByVal table As Table, ByVal model As Model) As Table
            ' A table that is still alive is returned unchanged. Only a disposed table is replaced
            ' by the model's table with the same key value, and whatever that lookup returns is
            ' passed back to the caller.
            If table.IsDisposed Then
                table = model.Tables.GetItemByKeyValue(table.GetKeyValue())
            End If
            Return table
        End Function

#End Region

        ''' <summary>
        ''' Selects rows from the whole table for string replacement. A blank or whitespace search
        ''' value selects the rows that have no value in the column and ignores the operator and
        ''' case flag. Otherwise a ModelRowQuery is run through Engine.Run.
        ''' </summary>
        Private Function QueryAffectedRows(ByVal table As Table, ByVal columnIdentity As IdentityBase, ByVal rowQueryOperator As StringOperator, ByVal rowQueryCaseSensitive As Boolean, ByVal rowQuerySearchValue As String) As RowCollection
            Dim propertyColumn As ColumnBase
            Dim cellConditionColumnCell As Cell
            Dim query As ModelRowQuery
            Dim rowCollection As RowCollection
            Dim stringQueryItem As StringValueQueryItem
            Dim tableInstanceQueryItem As TableInstanceQueryItem

            If String.IsNullOrWhiteSpace(rowQuerySearchValue) Then
                '   No search value has been supplied. Collect the rows which carry no value for the column.
                rowCollection = New RowCollection
                propertyColumn = table.Columns(columnIdentity.Key)
                For Each tableRow As Row In table.Rows
                    cellConditionColumnCell = tableRow.Cells(propertyColumn.Key)
                    If cellConditionColumnCell.HasValue = False Then
                        rowCollection.Add(tableRow)
                    End If
                Next
            Else
                '   A non empty search value has been supplied. Run the string value query.
                query = New ModelRowQuery(table.Model)
                ' The two query items together restrict the query to this table instance and apply
                ' the string comparison to the given column.
                tableInstanceQueryItem = New TableInstanceQueryItem(table)
                stringQueryItem = New StringValueQueryItem(columnIdentity, rowQueryOperator, rowQueryCaseSensitive, rowQuerySearchValue)
                query.AddQueryItem(tableInstanceQueryItem)
                query.AddQueryItem(stringQueryItem)
                rowCollection = DirectCast(Engine.Run(query), RowCollection)
            End If

            Return rowCollection
        End Function

        ''' <summary>
        ''' Same selection as QueryAffectedRows, but limited to the given rows. In the blank case
        ''' only those rows are scanned. Otherwise the whole table is queried and the result
        ''' intersected with them; for example, rows {A, B} and query hits {B, C} give {B}.
        ''' </summary>
        Private Function FilterAffectedRows(ByVal table As Table, ByVal rows As RowCollection, ByVal columnIdentity As IdentityBase, ByVal rowQueryOperator As StringOperator, ByVal rowQueryCaseSensitive As Boolean, ByVal rowQuerySearchValue As String) As RowCollection
            Dim propertyColumn As ColumnBase
            Dim cellConditionColumnCell As Cell
            Dim query As ModelRowQuery
            Dim rowCollection As RowCollection
            Dim stringQueryItem As StringValueQueryItem
            Dim tableInstanceQueryItem As TableInstanceQueryItem

            If String.IsNullOrWhiteSpace(rowQuerySearchValue) Then
                '   No search value has been supplied. Collect the rows which carry no value for the column.
                rowCollection = New RowCollection
                ' The column is looked up by the identity's key in the table, and each row's cell
                ' for that column is tested for having no value.
                propertyColumn = table.Columns(columnIdentity.Key)
                For Each tableRow As Row In rows
                    cellConditionColumnCell = tableRow.Cells(propertyColumn.Key)
                    If cellConditionColumnCell.HasValue = False Then
                        rowCollection.Add(tableRow)
                    End If
                Next
            Else
                '   A non empty search value has been supplied. Run the string value query.
                query = New ModelRowQuery(table.Model)
                tableInstanceQueryItem = New TableInstanceQueryItem(table)
                stringQueryItem = New StringValueQueryItem(columnIdentity, rowQueryOperator, rowQueryCaseSensitive, rowQuerySearchValue)
                query.AddQueryItem(tableInstanceQueryItem)
                query.AddQueryItem(stringQueryItem)
                rowCollection = DirectCast(Engine.Run(query), RowCollection)
                '   Restrict the query result to the rows supplied
                rowCollection = DirectCast(rows.GetIntersection(rowCollection), RowCollection)
            End If

            Return rowCollection
        End Function

#End Region

#Region "IClosable"

        ''' <summary>
        ''' Works on the shared instance whatever instance it is called on. It drops both helpers
        ''' and clears the shared field, so the next Create builds a new engine, and handlers
        ''' attached to the old instance are not carried over.
        ''' </summary>
        Public Sub Close()
            If _instance Is Nothing Then Exit Sub
            _instance._commandSimplificator = Nothing
            _instance._undoActionFunctionService = Nothing
            _instance = Nothing
        End Sub

#End Region

        ''' <summary>
        '''     Occurs when the engine is being reset
        ''' </summary>
        ''' <remarks>
        '''     Use this event to reset all cube specific settings, observers, undo stacks ot whatsoever to factory state.
        ''' </remarks>
        Public Event EngineReset(sender As CommandEngine, e As EventArgs)

        ''' <summary>
        '''     Occurs when the engine enters an undoable scope
        ''' </summary>
        Public Event EnterUndoScope(sender As CommandEngine, e As EventArgs)

        ''' <summary>
        '''     Occurs when the engine exited an undoable scope
        ''' </summary>
        Public Event ExitUndoScope(sender As CommandEngine, e As EventArgs)

        ''' <summary>
        '''     Occurs when an undoable command has been executed upon the model and hereby requires an undo entry on the stack
        ''' </summary>
        Public Event UndoableCommandDone(sender As CommandEngine, e As UndoableCommandDoneEventArgs)

        ''' <summary>
        '''     Occurs when an undoable command has been undone upon the cube model
        ''' </summary>
        Public Event CommandUndone(sender As CommandEngine, e As CommandUndoneEventArgs)
    End Class
End Namespace
