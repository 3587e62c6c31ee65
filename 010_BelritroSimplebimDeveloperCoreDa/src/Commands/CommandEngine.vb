Imports Belritro.Simplebim.Developer.Core.Units
Imports Belritro.Simplebim.Developer.Core.DataCube.Commands.CubeCommand
Imports Belritro.Simplebim.Developer.Core.DataCube.Commands.ModelCommand
Imports Belritro.Simplebim.Developer.Core.DataCube.Commands.ModelCommand.Schema
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.RowGroups
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView.TableViews
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query

Namespace Commands

    ''' <summary>
    ''' Runs cube, model and model-view commands, and reports them to listeners for undo handling.
    ''' One shared instance is handed out by Create. Its row and row-group trackers are passed to
    ''' commands so they can find current rows and groups after those have been replaced.
    ''' </summary>
    Public Class CommandEngine

#Region "Private Fields"
        ''' <summary>
        ''' Kept in step with _undoScopeLevel: True exactly while the level is above zero.
        ''' </summary>
        Private _inUndoScope As Boolean
        Private _undoScopeLevel As Integer
        Private _rowTracker As New RowTracker
        Private _rowGroupTracker As New RowGroupTracker
        ''' <summary>
        ''' Shared instance returned by Create until Close clears it.
        ''' </summary>
        Private Shared _commandEngine As CommandEngine
#End Region

#Region "Events"

        ''' <summary>
        ''' Raised when engine is reset.
        ''' </summary>
        Public Event EngineReset As EngineResetEventHandler

        ''' <summary>
        ''' Raised when new undo scope is created.
        ''' </summary>
        Public Event EnterUndoScope As EnterUndoScopeEventHandler

        ''' <summary>
        ''' Raised when undo scope exits.
        ''' </summary>
        Public Event ExitUndoScope As ExitUndoScopeEventHandler

        ''' <summary>
        ''' Indicates that an undoable command was completed.
        ''' </summary>
        Public Event UndoableCommandDone As UndoableCommandDoneEventHandler

        ''' <summary>
        ''' Raised when a command has been undone.
        ''' </summary>
        Public Event CommandUndone As CommandUndoneEventHandler

#End Region

#Region "Properties"

        ''' <summary>
        ''' Returns true if an undo scope has been entered, false otherwise.
        ''' </summary>
        Public ReadOnly Property IsInUndoScope As Boolean
            Get
                Return _inUndoScope
            End Get
        End Property

        ''' <summary>
        ''' Indicates current undo scope level.
        ''' </summary>
        Public ReadOnly Property UndoScopeLevel As Integer
            Get
                Return _undoScopeLevel
            End Get
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Private so that instances come only from Create.
        ''' </summary>
        Private Sub New()

        End Sub

        ''' <summary>
        ''' Creates a command engine.
        ''' </summary>
        Public Shared Function Create() As CommandEngine
            ' Lazily builds the shared engine. Every caller gets the same instance until Close.
            If _commandEngine Is Nothing Then _commandEngine = New CommandEngine
            Return _commandEngine
        End Function

        ''' <summary>
        ''' Replaces both trackers, so row and row-group mappings recorded by earlier commands are
        ''' no longer available. Listeners are told after the new trackers are in place.
        ''' </summary>
        Public Sub [Reset]()
            _rowTracker = New RowTracker
            _rowGroupTracker = New RowGroupTracker
            RaiseEvent EngineReset(Me, New EventArgs)
        End Sub

        ''' <summary>
        ''' Starts an undo scope.
        ''' </summary>
        Public Sub BeginUndoScope()
            ' Scopes nest by counting. Only the outermost Begin raises EnterUndoScope. For
            ' example, three Begins raise the event once and leave the level at 3.
            _undoScopeLevel += 1
            If _undoScopeLevel = 1 Then
                _inUndoScope = True
                RaiseEvent EnterUndoScope(Me, New EventArgs)
            End If
        End Sub

        ''' <summary>
        ''' Exits the current undo scope.
        ''' </summary>
        Public Sub EndUndoScope()
            EndUndoScope(False)
        End Sub

        ''' <summary>
        ''' Exits the current undo scope.
        ''' </summary>
        ''' <param name="force">
        ''' If true, undo scope will be closed.
        ''' </param>
        Public Sub EndUndoScope(ByVal force As Boolean)
            ' Calling this outside a scope does nothing, so extra End calls cannot push the level
            ' below zero.
            If _inUndoScope = False Then Exit Sub
            _undoScopeLevel -= 1
            ' Without force, only the End that brings the level back to zero closes the scope.
            ' With force, any End closes all nested levels at once and resets the level to 0. For
            ' example, with the level at 3, a plain End leaves it at 2, while a forced End resets
            ' it to 0 and raises ExitUndoScope.
            If force = False AndAlso _undoScopeLevel <> 0 Then
                Exit Sub
            End If
            _inUndoScope = False
            _undoScopeLevel = 0
            RaiseEvent ExitUndoScope(Me, New EventArgs)
        End Sub

        ''' <summary>
        ''' Executes one or more commands on the engine's current
        ''' <see cref="DataCube.Cube"/> object.
        ''' </summary>
        ''' <param name="cube">
        ''' A <see cref="DataCube.Cube"/> object on which to execute the commands.
        ''' </param>
        ''' <param name="commands">
        ''' One or more commands to execute on the current
        ''' <see cref="Cube"/>.
        ''' </param>
        Public Sub DoCubeCommands(ByVal cube As Cube, ByVal commands As IEnumerable(Of CommandBase))
            Dim cubeCommands As New List(Of CubeCommandBase)

            ' Commands that are not cube commands are dropped here without notice.
            For Each command As CommandBase In commands
                If TypeOf command Is CubeCommandBase Then
                    cubeCommands.Add(CType(command, CubeCommandBase))
                End If
            Next

            DoCubeCommands(cube, CType(cubeCommands, IEnumerable(Of CubeCommandBase)))
        End Sub

        ''' <summary>
        ''' Executes one or more commands on the engine's current
        ''' <see cref="DataCube.Cube"/> object.
        ''' </summary>
        ''' <param name="cube">
        ''' A <see cref="DataCube.Cube"/> object on which to execute the commands.
        ''' </param>
        ''' <param name="commands">
        ''' One or more commands to execute on the current
        ''' <see cref="Cube"/>.
        ''' </param>
        Public Sub DoCubeCommands(ByVal cube As Cube,
                                  ByVal commands As IEnumerable(Of CubeCommandBase))

            ' Commands run one by one in the given order. Each is independent, so one that does
            ' nothing does not stop the rest.
            For Each command As CubeCommandBase In commands
                DoCubeCommandInternal(cube, command, False, False)
            Next
        End Sub

        ''' <summary>
        ''' Executes a <see cref="DataCube.CubeCommandBase"/>
        ''' command on the the engine's current
        ''' <see cref="DataCube.Cube"/> object.
        ''' </summary>
        ''' <param name="cube">
        ''' A <see cref="DataCube.Cube"/> object on which to execute the commands.
        ''' </param>
        ''' <param name="command">
        ''' A <see cref="DataCube.CubeCommandBase"/> command 
        ''' to execute on the current
        ''' <see cref="Belritro.Simplebim.Developer.Core.DataCube.Cube"/>.
        ''' </param>
        Public Sub DoCubeCommand(ByVal cube As Cube, ByVal command As CubeCommandBase)
            DoCubeCommandInternal(cube, command, False, False)
        End Sub

        ''' <summary>
        ''' Executes a <see cref="DataCube.CubeCommandBase"/>
        ''' command on the engine's current
        ''' <see cref="DataCube.Cube"/>.
        ''' </summary>
        ''' <param name="cube">
        ''' A <see cref="DataCube.Cube"/> object on which to execute the commands.
        ''' </param>
        ''' <param name="command">
        ''' A <see cref="DataCube.CubeCommandBase"/> command 
        ''' to execute on the current
        ''' <see cref="Belritro.Simplebim.Developer.Core.DataCube.Cube"/>.
        ''' </param>
        Public Sub DoCubeCommandWithUndo(ByVal cube As Cube, ByVal command As CubeCommandBase)
            DoCubeCommandInternal(cube, command, True, False)
        End Sub

        ''' <summary>
        ''' Undoes a command.
        ''' </summary>
        ''' <param name="cube">
        ''' The <see cref="DataCube.Cube"/> on which to undo the command.
        ''' </param>
        ''' <param name="command">
        ''' The command to be undone.
        ''' </param>
        Public Sub UndoCubeCommand(ByVal cube As Cube,
                                   ByVal command As CubeCommandBase)
            DoCubeCommandInternal(cube, command, False, True)
        End Sub


        ''' <summary>
        ''' createUndo asks for UndoableCommandDone to be raised. undoCommand marks the call as an
        ''' undo, which raises CommandUndone instead. Both events carry command.Undo.
        ''' </summary>
        Private Sub DoCubeCommandInternal(ByVal cube As Cube,
                                          ByVal command As CubeCommandBase,
                                          ByVal createUndo As Boolean,
                                          Optional ByVal undoCommand As Boolean = False)


            Dim commandDone As Boolean

            If TypeOf command Is AddIdentificationSource Then
                With DirectCast(command, AddIdentificationSource)
                    ' An identification source whose key already exists is not added again, so a
                    ' repeated command changes nothing and raises no event.
                    If Not cube.IdentificationSources.Contains(.SourceKey) Then
                        cube.IdentificationSources.Add(
                            .SourceKey,
                            .Name,
                            .SemanticLevel,
                            .SourceReference,
                            .IdentificationReferenceBase)
                        commandDone = True
                    End If
                End With
            ElseIf TypeOf command Is AddIdentity Then
                With DirectCast(command, AddIdentity)
                    ' Semantic identities also record their source and definition reference.
                    ' Non-semantic ones keep only key value, name and description.
                    If .IsSemantic Then
                        cube.Identities.Add(
                            .SourceKeyValue,
                            .Name,
                            .Description,
                            .Source,
                            .DefinitionReference)
                    Else
                        cube.Identities.Add(
                            .SourceKeyValue,
                            .Name,
                            .Description)
                    End If
                End With
                commandDone = True
            ElseIf TypeOf command Is AddIdentityMetadata Then
                With DirectCast(command, AddIdentityMetadata)
                    .Identity.Metadata.SetItem(.Key, .Value)
                End With
                commandDone = True
            ElseIf TypeOf command Is ClearIdentityMetadata Then
                With DirectCast(command, ClearIdentityMetadata)
                    .Identity.Metadata.ClearItems()
                End With
                commandDone = True
            ElseIf TypeOf command Is AddClassification Then
                commandDone = DirectCast(command, AddClassification).Execute(cube)
            Else
                ' Unknown command types are ignored and raise no event.
                Exit Sub
            End If

            ' No event is raised for a command that did nothing, so listeners never record an undo
            ' step for it.
            If commandDone = False Then
                Exit Sub
            End If

            ' At cube level CommandUndone is raised whenever undoCommand is True, whatever
            ' createUndo is. UndoCubeCommand passes createUndo False and still raises the event.
            If undoCommand = True Then
                '!	Fire undoable command undone event, if any.
                RaiseEvent CommandUndone(Me, _
                                         New CommandUndoneEventArgs( _
                                         CommandLevel.Cube, command.Undo))
            ElseIf createUndo = True AndAlso command.IsUndoable Then
                '! Fire undoable event, if any.
                RaiseEvent UndoableCommandDone(Me, _
                                               New UndoableCommandDoneEventArgs( _
                                               CommandLevel.Cube, _
                                               command.Undo))
            End If
        End Sub

        ''' <summary>
        ''' Executes one or more commands on the engine's current
        ''' <see cref="DataCube.DataModel.Model"/>, without undo.
        ''' </summary>
        ''' <param name="model">
        ''' A <see cref="DataCube.DataModel.Model"/> object on which to execute the commands.
        ''' </param>
        ''' <param name="commands">
        ''' One or more commands to execute.
        ''' </param>
        Public Sub DoModelCommands(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model, ByVal commands As IEnumerable(Of CommandBase))
            DoModelCommandsInternal(model, commands, False)
        End Sub

        ''' <summary>
        ''' Executes one or more commands on the engine's current
        ''' <see cref="DataCube.DataModel.Model"/>, with undo.
        ''' </summary>
        ''' <param name="model">
        ''' A <see cref="DataCube.DataModel.Model"/> object on which to execute the commands.
        ''' </param>
        ''' <param name="commands">
        ''' One or more commands to execute.
        ''' </param>
        Public Sub DoModelCommandsWithUndo(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model, ByVal commands As IEnumerable(Of CommandBase))
            DoModelCommandsInternal(model, commands, True)
        End Sub

        ''' <summary>
        ''' Executes one or more commands on the engine's current
        ''' <see cref="DataCube.DataModel.Model"/>, optionally setting up for undo.
        ''' </summary>
        ''' <param name="model">
        ''' A <see cref="DataCube.DataModel.Model"/> object on which to execute the commands.
        ''' </param>
        ''' <param name="commands">
        ''' One or more commands to execute.
        ''' </param>
        ''' <param name="createUndo">
        ''' A boolean value which determines whether an undo command should be created.
        ''' </param>
        Public Sub DoModelCommandsInternal(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model,
                                           ByVal commands As IEnumerable(Of CommandBase),
                                           ByVal createUndo As Boolean)
            Dim modelSchemaCommands As New List(Of ModelCommandBase)

            ' Commands that are not model commands are dropped here without notice.
            For Each command As CommandBase In commands
                If TypeOf command Is ModelCommandBase Then
                    modelSchemaCommands.Add(CType(command, ModelCommandBase))
                End If
            Next

            DoModelCommandsInternal(model, CType(modelSchemaCommands, IEnumerable(Of ModelCommandBase)), createUndo)
        End Sub

        ''' <summary>
        ''' Executes one or more commands on the engine's current
        ''' <see cref="DataCube.DataModel.Model"/>, without undo.
        ''' </summary>
        ''' <param name="model">
        ''' A <see cref="DataCube.DataModel.Model"/> object on which to execute the commands.
        ''' </param>
        ''' <param name="commands">
        ''' One or more commands to execute.
        ''' </param>
        Public Sub DoModelCommands(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model,
                                   ByVal commands As IEnumerable(Of ModelCommandBase))
            DoModelCommandsInternal(model, commands, False)
        End Sub

        ''' <summary>
        ''' Executes one or more commands on the engine's current
        ''' <see cref="DataCube.DataModel.Model"/>, with undo.
        ''' </summary>
        ''' <param name="model">
        ''' A <see cref="DataCube.DataModel.Model"/> object on which to execute the commands.
        ''' </param>
        ''' <param name="commands">
        ''' One or more commands to execute.
        ''' </param>
        Public Sub DoModelCommandsWithUndo(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model, ByVal commands As IEnumerable(Of ModelCommandBase))
            DoModelCommandsInternal(model, commands, True)
        End Sub

        ''' <summary>
        ''' Executes one or more commands on the engine's current
        ''' <see cref="DataCube.DataModel.Model"/>, optionally setting up for undo.
        ''' </summary>
        ''' <param name="model">
        ''' A <see cref="DataCube.DataModel.Model"/> object on which to execute the commands.
        ''' </param>
        ''' <param name="commands">
        ''' One or more commands to execute.
        ''' </param>
        ''' <param name="createUndo">
        ''' A boolean value which determines whether an undo command should be created.
        ''' </param>
        ''' <remarks>
        ''' Schema commands are executed before data commands.
        ''' </remarks>
        Public Sub DoModelCommandsInternal(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model,
                                           ByVal commands As IEnumerable(Of ModelCommandBase),
                                           ByVal createUndo As Boolean)

            ' Runs in two passes so that every schema command (for example adding a column) runs
            ' before any data command that may write to it. For example, in the order
            ' [SetCellValues, AddColumn], AddColumn still runs first. The sequence is enumerated
            ' twice, so it must give the same items both times. A command that is neither schema
            ' nor data is not run here.
            For Each command As ModelCommandBase In commands
                If TypeOf command Is ModelSchemaCommandBase Then
                    DoModelCommandInternal(model, command, createUndo, False)
                End If
            Next
            For Each command As ModelCommandBase In commands
                If TypeOf command Is ModelDataCommandBase Then
                    DoModelCommandInternal(model, command, createUndo, False)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Executes a command on the engine's current
        ''' <see cref="DataCube.DataModel.Model"/>, without undo.
        ''' </summary>
        ''' <param name="model">
        ''' A <see cref="DataCube.DataModel.Model"/> object on which to execute the command.
        ''' </param>
        ''' <param name="command">
        ''' The command to be executed.
        ''' </param>
        Public Sub DoModelCommand(
            ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model, ByVal command As ModelCommandBase)
            DoModelCommandInternal(model, command, False, False)
        End Sub

        ''' <summary>
        ''' Executes a command on the engine's current
        ''' <see cref="DataCube.DataModel.Model"/> and sets it up for undo.
        ''' </summary>
        ''' <param name="model">
        ''' A <see cref="DataCube.DataModel.Model"/> object on which to execute the command.
        ''' </param>
        ''' <param name="command">
        ''' The command to be executed.
        ''' </param>
        Public Sub DoModelCommandWithUndo(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model, ByVal command As ModelCommandBase)
            DoModelCommandInternal(model, command, True, False)
        End Sub

        ''' <summary>
        ''' Undoes a command.
        ''' </summary>
        ''' <param name="model">
        ''' The <see cref="DataCube.DataModel.Model"/> on which to undo the command.
        ''' </param>
        ''' <param name="command">
        ''' The command to be undone.
        ''' </param>
        Public Sub UndoModelCommand(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model,
                                    ByVal command As ModelCommandBase)
            DoModelCommandInternal(model, command, True, True)
        End Sub


        ''' <summary>
        ''' Dispatches on runtime type in an If/ElseIf chain, so the first matching branch wins. A
        ''' command type derived from another type in this chain must be tested before its base, or
        ''' the base branch will handle it. Only a command whose branch sets commandDone to True
        ''' raises an event.
        ''' </summary>
        Private Sub DoModelCommandInternal(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model,
                                           ByVal command As ModelCommandBase,
                                           ByVal createUndo As Boolean,
                                           Optional ByVal undoCommand As Boolean = False)

            Dim commandDone As Boolean
            '! Dispatch command to proper handler. This is needed,
            '!	Select Case on objects does not work.
            If TypeOf command Is ModelCommandGroup Then
                ' Child commands are run with undoCommand True and createUndo False, so at model
                ' and view level they raise no events of their own. Only the group's own outcome
                ' is reported. commandDone is True even if every child does nothing.
                With DirectCast(command, ModelCommandGroup)

                    For Each i As CommandBase In .Commands
                        If TypeOf i Is ModelCommandBase Then
                            DoModelCommandInternal(model, CType(i, ModelCommandBase), False, True)
                        ElseIf TypeOf i Is ModelViewCommandBase Then
                            ' A view command inside a model group runs against its own ModelView,
                            ' not against anything derived from the model passed in.
                            DoModelViewCommandInternal(CType(i, ModelViewCommandBase).ModelView,
                                                       CType(i, ModelViewCommandBase), False, True)
                        End If
                    Next
                    commandDone = True
                End With
            ElseIf TypeOf command Is AddColumn Then
                With DirectCast(command, AddColumn)

                    ' A column whose identity key already exists is not added again, so repeating
                    ' the command is harmless.
                    If Not .Table.Columns.Contains(.ColumnIdentity.Key) Then
                        ' The owning table is swapped for the live instance before the column is
                        ' added to it.
                        .SetTable(ResolveTable(.Table, model))

                        If .ColumnType = ColumnType.MeasureValue Then
                            Dim column As MeasureValueColumnBase = .Table.Columns.Add(.ColumnIdentity,
                                                                                                .ColumnUnitType,
                                                                                                .ColumnAggregationType)
                            ' An unknown unit symbol leaves the column's default unit in place.
                            If Not String.IsNullOrEmpty(.ColumnUnitSymbol) Then
                                Dim i As UnitDefinitionBase = Application.UnitUtility.GetUnitDefinition(.ColumnUnitSymbol)
                                If i IsNot Nothing Then
                                    column.SetUnitOverride(i)
                                End If
                            End If
                        Else
                            .Table.Columns.Add(.ColumnIdentity,
                                               .ColumnType,
                                               .ColumnAggregationType)
                        End If
                    End If

                End With
            ElseIf TypeOf command Is ConvertColumn Then
                With DirectCast(command, ConvertColumn)
                    .Table = ResolveTable(.Table, model)
                    commandDone = .Execute()
                End With
            ElseIf TypeOf command Is AddColumnClassification Then
                With DirectCast(command, AddColumnClassification)
                    .Column.Classifications.Add(.Classification)
                End With
            ElseIf TypeOf command Is SwapColumns Then
                With DirectCast(command, SwapColumns)
                    ' The table is resolved and the swap run only when the command reports it is
                    ' valid and swappable. Otherwise commandDone stays False and no event is
                    ' raised.
                    If .IsValid AndAlso .CanSwap Then
                        .SetTable(ResolveTable(.Table, model))
                        commandDone = .Execute(_rowTracker)
                    End If
                End With
            ElseIf TypeOf command Is SetCellValuesBase Then
                With DirectCast(command, SetCellValuesBase)
                    .SetTable(ResolveTable(.Table, model))
                    commandDone = .Execute(_rowTracker)
                End With
            ElseIf TypeOf command Is ReplaceCellValuesBase Then
                Dim replaceCommand As ReplaceCellValuesBase = DirectCast(command, ReplaceCellValuesBase)
                ' Only the string variant of ReplaceCellValuesBase is handled. Any other subtype
                ' matches this branch but changes nothing.
                If TypeOf replaceCommand Is ReplaceCellValuesString Then
                    Dim rows As RowCollection
                    Dim command1 As ReplaceCellValuesString
                    command1 = DirectCast(replaceCommand, ReplaceCellValuesString)
                    replaceCommand.SetTable(ResolveTable(replaceCommand.Table, model))
                    rows = New RowCollection

                    ' Regular-expression modes pick rows by matching the query column in each of
                    ' ActualRows. Unless the query column is a single-valued string column, no row
                    ' is selected and nothing is replaced. Both the plain and the inverse mode
                    ' select rows with the same Match test.
                    If command1.CellReplaceOperator = ReplaceCellValueStringOperator.RegularExpression Or
                        command1.CellReplaceOperator = ReplaceCellValueStringOperator.RegularExpressionInverse Then
                        Dim queryColumn As DataModel.ColumnBase = replaceCommand.Table.Columns(replaceCommand.RowQueryColumnIdentity.Key)
                        If queryColumn.ColumnType = ColumnType.String AndAlso
                            queryColumn.AggregationType = AggregationType.Single Then
                            For Each row As DataModel.Row In command1.ActualRows
                                Dim cell As DataModel.Cell = row.Cells(queryColumn.Key)
                                ' Cells without a non-empty value are never matched, so empty
                                ' cells are skipped in regex mode.
                                If cell.HasNonEmptyValue Then
                                    If Query.Engine.ResolveStringMatch(CType(cell.Value, DataModel.CellValues.StringValue).Value,
                                                                       Query.StringOperator.Match,
                                                                       True,
                                                                       command1.RowQuerySearchValue) Then
                                        rows.Add(row)
                                    End If
                                End If
                            Next
                        End If
                    ElseIf command1.HasRows Then
                        If replaceCommand.ActualRows.Count > 0 Then
                            rows = FindRows(replaceCommand.Table,
                                            replaceCommand.ActualRows,
                                            replaceCommand.RowQueryColumnIdentity,
                                            command1.RowQueryOperator,
                                            command1.RowQueryCaseSensitive,
                                            command1.RowQuerySearchValue)
                        End If
                    ElseIf replaceCommand.Table.Rows.Count > 0 Then
                        rows = FindRows(replaceCommand.Table,
                                        Nothing,
                                        replaceCommand.RowQueryColumnIdentity,
                                        command1.RowQueryOperator,
                                        command1.RowQueryCaseSensitive,
                                        command1.RowQuerySearchValue)
                    End If

                    If rows.Count > 0 Then
                        Dim replaceColumn As DataModel.ColumnBase = replaceCommand.Table.Columns(replaceCommand.CellReplaceColumnIdentity.Key)
                        Dim newValue As String = Nothing
                        Dim doubleValue As Double
                        Dim integerValue As Integer

                        For Each row As DataModel.Row In rows
                            Dim cell As DataModel.Cell = row.Cells(replaceColumn.Key)

                            ' String columns compute the new text from the old one, with a missing
                            ' cell read as an empty string. An empty result removes the cell
                            ' rather than storing an empty string.
                            If replaceColumn.ColumnType = ColumnType.String Then
                                Dim oldValue As String
                                If cell.HasValue Then
                                    oldValue = CType(cell.Value, DataModel.CellValues.StringValue).Value
                                Else
                                    oldValue = String.Empty
                                End If
                                ' When TryGetNewCellValue returns False the cell is left as it
                                ' was.
                                If command1.TryGetNewCellValue(oldValue, newValue) Then
                                    If String.IsNullOrEmpty(newValue) Then
                                        ' Rows are looked up by key value in the resolved table,
                                        ' so rows found through a stale table still write to the
                                        ' live one.
                                        replaceCommand.Table.Rows(row.KeyValue).Cells.Remove(replaceColumn.Key)
                                    Else
                                        replaceCommand.Table.Rows(row.KeyValue).Cells.Add(replaceColumn.Key, newValue)
                                    End If
                                End If
                            ElseIf String.IsNullOrWhiteSpace(command1.CellReplaceValue) Then
                                replaceCommand.Table.Rows(row.KeyValue).Cells.Remove(replaceColumn.Key)
                            Else
                                Select Case replaceColumn.ColumnType
                                    ' Column types not listed here are left unchanged even when a
                                    ' replacement value is given.
                                    Case ColumnType.MeasureValue
                                        ' Parsing uses the current culture, so decimal separators
                                        ' follow the machine settings. A value that does not parse
                                        ' leaves the cell unchanged rather than clearing it.
                                        If Double.TryParse(command1.CellReplaceValue, doubleValue) Then
                                            replaceCommand.Table.Rows(row.KeyValue).Cells.Add(replaceColumn.Key,
                                                                                              New DataModel.CellValues.MeasureValue(doubleValue))
                                        End If
                                    Case ColumnType.Boolean
                                        ' The text is lower-cased and trimmed before it is
                                        ' compared. Text that matches neither case leaves the cell
                                        ' unchanged.
                                        Select Case command1.CellReplaceValue.ToLower().Trim()
                                            Case "", ""
                                                replaceCommand.Table.Rows(row.KeyValue).Cells.Add(replaceColumn.Key, True)
                                            Case "", ""
                                                replaceCommand.Table.Rows(row.KeyValue).Cells.Add(replaceColumn.Key, False)
                                        End Select
                                    Case ColumnType.Double
                                        If Double.TryParse(command1.CellReplaceValue, doubleValue) Then
                                            replaceCommand.Table.Rows(row.KeyValue).Cells.Add(replaceColumn.Key, doubleValue)
                                        End If
                                    Case ColumnType.Integer
                                        If Integer.TryParse(command1.CellReplaceValue, integerValue) Then
                                            replaceCommand.Table.Rows(row.KeyValue).Cells.Add(replaceColumn.Key, integerValue)
                                        End If
                                    Case ColumnType.Logical
                                        ' Three-state column: text that matches none of the three
                                        ' cases leaves the cell unchanged.
                                        Select Case command1.CellReplaceValue.ToLower().Trim()
                                            Case ""
                                                replaceCommand.Table.Rows(row.KeyValue).Cells.Add(replaceColumn.Key, LogicalType.True)
                                            Case ""
                                                replaceCommand.Table.Rows(row.KeyValue).Cells.Add(replaceColumn.Key, LogicalType.False)
                                            Case ""
                                                replaceCommand.Table.Rows(row.KeyValue).Cells.Add(replaceColumn.Key, LogicalType.Unknown)
                                        End Select
                                End Select
                            End If
                        Next
                    End If
                End If
            ElseIf TypeOf command Is CopyCellValues Then
                With DirectCast(command, CopyCellValues)
                    ' An invalid copy is skipped without touching the table and raises no event.
                    If .IsValid Then
                        .SetTable(ResolveTable(.Table, model))
                        commandDone = .Execute(_rowTracker)
                    End If
                End With
            ElseIf TypeOf command Is CopyGroupValues Then
                With DirectCast(command, CopyGroupValues)
                    If .IsValid Then
                        .SetTable(ResolveTable(.Table, model))
                        commandDone = .Execute(_rowTracker)
                    End If
                End With
            ElseIf TypeOf command Is AddTableIdentity Then
                With DirectCast(command, AddTableIdentity)
                    .Table.Identities.Add(.Identity)
                End With
            ElseIf TypeOf command Is AddColumnIdentity Then
                With DirectCast(command, AddColumnIdentity)
                    .Column.Identities.Add(.Identity)
                End With
            ElseIf TypeOf command Is AddActorsToModelRow Then
                With DirectCast(command, AddActorsToModelRow)
                    .SetTable(ResolveTable(.Table, model))
                    commandDone = .Execute(_rowTracker)
                End With
            ElseIf TypeOf command Is RemoveActorsFromModelRow Then
                With DirectCast(command, RemoveActorsFromModelRow)
                    ResolveRowTable(.Row, model)
                    commandDone = .Execute(_rowTracker)
                End With
            ElseIf TypeOf command Is AddRowToModelTable Then
                With DirectCast(command, AddRowToModelTable)
                    .SetTable(ResolveTable(.Table, model))
                    commandDone = .Execute(_rowTracker)
                End With
            ElseIf TypeOf command Is RemoveRowFromModelTable Then
                With DirectCast(command, RemoveRowFromModelTable)
                    ResolveRowTable(.Row, model)
                    commandDone = .Execute(_rowTracker)
                End With
            ElseIf TypeOf command Is AddRowGroup Then
                commandDone = DirectCast(command, AddRowGroup).Execute(_rowGroupTracker)
            ElseIf TypeOf command Is AddRowUngrouped Then
                commandDone = DirectCast(command, AddRowUngrouped).Execute(_rowGroupTracker)
            ElseIf TypeOf command Is RemoveRowGroup Then
                commandDone = DirectCast(command, RemoveRowGroup).Execute(_rowGroupTracker)
            ElseIf TypeOf command Is AddRowsToRowGroup Then
                commandDone = DirectCast(command, AddRowsToRowGroup).Execute(_rowGroupTracker, _rowTracker)
            ElseIf TypeOf command Is RemoveRowsFromRowGroup Then
                commandDone = DirectCast(command, RemoveRowsFromRowGroup).Execute(_rowGroupTracker, _rowTracker)
            ElseIf TypeOf command Is SetRowGroupName Then
                commandDone = DirectCast(command, SetRowGroupName).Execute(_rowGroupTracker)
            ElseIf TypeOf command Is SetRowGroupRule Then
                commandDone = DirectCast(command, SetRowGroupRule).Execute(_rowGroupTracker)
            ElseIf TypeOf command Is SetRowGroupCollectRowsFromChildGroups Then
                commandDone = DirectCast(command, SetRowGroupCollectRowsFromChildGroups).Execute(_rowGroupTracker)
            ElseIf TypeOf command Is SetRowGroupClassification Then
                commandDone = DirectCast(command, SetRowGroupClassification).Execute(_rowGroupTracker)
            ElseIf TypeOf command Is SetRowGroupPropertyValue Then
                commandDone = DirectCast(command, SetRowGroupPropertyValue).Execute(_rowGroupTracker)
            ElseIf TypeOf command Is AddPropertyToRowGroup Then
                commandDone = DirectCast(command, AddPropertyToRowGroup).Execute(_rowGroupTracker)
            ElseIf TypeOf command Is RemovePropertyFromRowGroup Then
                commandDone = DirectCast(command, RemovePropertyFromRowGroup).Execute(_rowGroupTracker)
            ElseIf TypeOf command Is SetActor2DTransformationMatrix Then
                commandDone = CType(command, SetActor2DTransformationMatrix).Execute()
            ElseIf TypeOf command Is SetActor3DTransformationMatrix Then
                commandDone = CType(command, SetActor3DTransformationMatrix).Execute()
            ElseIf TypeOf command Is ClearActor2DTransformationMatrix Then
                commandDone = CType(command, ClearActor2DTransformationMatrix).Execute()
            ElseIf TypeOf command Is ClearActor3DTransformationMatrix Then
                commandDone = CType(command, ClearActor3DTransformationMatrix).Execute()
            ElseIf TypeOf command Is AddRowGroupCategory Then
                commandDone = DirectCast(command, AddRowGroupCategory).Execute(model)
            Else
                ' Unknown command types are ignored and raise no event.
                Exit Sub
            End If

            If commandDone = False Then
                Exit Sub
            End If

            ' At model level an undo raises CommandUndone only when createUndo is also True.
            ' UndoModelCommand passes True, while the group path passes False, so undoing a group
            ' reports only the group.
            If undoCommand = True Then
                If createUndo = True Then
                    '!	Fire undoable command undone event, if any.
                    RaiseEvent CommandUndone(Me,
                                             New CommandUndoneEventArgs(
                                             CommandLevel.Model,
                                             command.Undo))
                End If
            ElseIf createUndo = True AndAlso command.IsUndoable Then
                '! Fire undoable event, if any.
                RaiseEvent UndoableCommandDone(Me, New UndoableCommandDoneEventArgs(CommandLevel.Model,
                                                                                    command.Undo))
            End If
        End Sub

        ''' <summary>
        ''' Executes one or more commands on the engine's current
        ''' <see cref="DataCube.DataModelView.ModelView"/>, without undo.
        ''' </summary>
        ''' <param name="modelView">
        ''' A <see cref="DataCube.DataModelView.ModelView"/> object on which to execute the commands.
        ''' </param>
        ''' <param name="commands">
        ''' One or more commands to execute.
        ''' </param>
        Public Sub DoModelViewCommands(
            ByVal modelView As Belritro.Simplebim.Developer.Core.DataCube.DataModelView.ModelView,
            ByVal commands As IEnumerable(Of CommandBase))

            Dim modelViewSchemaCommands As _
                New List(Of ModelViewCommandBase)
            ' Commands that are not model-view commands are dropped here without notice.
            For Each command As CommandBase In commands
                If TypeOf command Is ModelViewCommandBase Then _
                    modelViewSchemaCommands. _
                    Add(CType(command, ModelViewCommandBase))

            Next

            DoModelViewCommands(modelView, CType(modelViewSchemaCommands, IEnumerable(Of ModelViewCommandBase)))

        End Sub

        ''' <summary>
        ''' Executes one or more commands on the engine's current
        ''' <see cref="DataCube.DataModelView.ModelView"/>, without undo.
        ''' </summary>
        ''' <param name="modelView">
        ''' A <see cref="DataCube.DataModelView.ModelView"/> object on which to execute the commands.
        ''' </param>
        ''' <param name="commands">
        ''' One or more commands to execute.
        ''' </param>
        Public Sub DoModelViewCommands(
            ByVal modelView As Belritro.Simplebim.Developer.Core.DataCube.DataModelView.ModelView,
            ByVal commands As IEnumerable(Of ModelViewCommandBase))

            For Each i As ModelViewCommandBase In commands
                DoModelViewCommandInternal(modelView, i, False, False)
            Next

        End Sub

        ''' <summary>
        ''' Executes a command on the engine's current
        ''' <see cref="DataCube.DataModelView.ModelView"/>, without undo.
        ''' </summary>
        ''' <param name="modelView">
        ''' A <see cref="DataCube.DataModelView.ModelView"/> object on which to execute the command.
        ''' </param>
        ''' <param name="command">
        ''' The command to be executed.
        ''' </param>
        Public Sub DoModelViewCommand(
            ByVal modelView As Belritro.Simplebim.Developer.Core.DataCube.DataModelView.ModelView,
            ByVal command As ModelViewCommandBase)
            DoModelViewCommandInternal(modelView, command, False, False)
        End Sub

        ''' <summary>
        ''' Executes a command on the engine's current
        ''' <see cref="DataCube.DataModelView.ModelView"/> and sets it up for undo.
        ''' </summary>
        ''' <param name="modelView">
        ''' A <see cref="DataCube.DataModelView.ModelView"/> object on which to execute the command.
        ''' </param>
        ''' <param name="command">
        ''' The command to be executed.
        ''' </param>
        Public Sub DoModelViewCommandWithUndo(
            ByVal modelView As Belritro.Simplebim.Developer.Core.DataCube.DataModelView.ModelView,
            ByVal command As ModelViewCommandBase)
            DoModelViewCommandInternal(modelView, command, True, False)
        End Sub

        ''' <summary>
        ''' Undoes a command.
        ''' </summary>
        ''' <param name="modelView">
        ''' The <see cref="DataCube.DataModelView.ModelView"/> on which to undo the command.
        ''' </param>
        ''' <param name="command">
        ''' The command to be undone.
        ''' </param>
        Public Sub UndoModelViewCommand(
            ByVal modelView As Belritro.Simplebim.Developer.Core.DataCube.DataModelView.ModelView,
            ByVal command As ModelViewCommandBase)
            DoModelViewCommandInternal(modelView, command, True, True)
        End Sub


        ''' <summary>
        ''' Same dispatch rules as the model path. The first matching type wins, and only branches
        ''' that set commandDone raise events.
        ''' </summary>
        Private Sub DoModelViewCommandInternal(ByVal modelView As Belritro.Simplebim.Developer.Core.DataCube.DataModelView.ModelView,
                                               ByVal command As ModelViewCommandBase,
                                               ByVal createUndo As Boolean,
                                               Optional ByVal undoCommand As Boolean = False)

            Dim commandDone As Boolean
            '! Dispatch command to proper handler. This is needed,
            '!	Select Case on objects does not work.
            If TypeOf command Is ModelViewCommandGroup Then
                With DirectCast(command, ModelViewCommandGroup)

                    ' Children run with undoCommand True and createUndo False, so they raise no
                    ' events. Only the group's own outcome is reported.
                    For Each i As ModelViewCommandBase In .Commands
                        DoModelViewCommandInternal(modelView, i, False, True)
                    Next
                    commandDone = True
                End With
            ElseIf TypeOf command Is AddTableViewClassification Then
                With DirectCast(command, AddTableViewClassification)
                    ' The result from the classification collection decides whether the command
                    ' counts as done. An add that changes nothing raises no event.
                    commandDone = modelView.TableClassifications.Add(.Classification, .Table)
                End With
            ElseIf TypeOf command Is RemoveTableViewClassification Then
                With DirectCast(command, RemoveTableViewClassification)
                    commandDone = modelView.TableClassifications.Remove(.Classification, .Table)
                End With
            ElseIf TypeOf command Is AddColumnViewClassification Then
                commandDone = DirectCast(command, AddColumnViewClassification).Execute()
            ElseIf TypeOf command Is RemoveColumnViewClassification Then
                commandDone = DirectCast(command, RemoveColumnViewClassification).Execute()
            ElseIf TypeOf command Is AddRowViewClassification Then
                commandDone = DirectCast(command, AddRowViewClassification).Execute()
            ElseIf TypeOf command Is RemoveRowViewClassification Then
                commandDone = DirectCast(command, RemoveRowViewClassification).Execute()
            ElseIf TypeOf command Is SetRowViewAppearance Then
                commandDone = DirectCast(command, SetRowViewAppearance).Execute()
            ElseIf TypeOf command Is SetDefaultTableViewIdentity Then
                With DirectCast(command, SetDefaultTableViewIdentity)
                    .Table.SetDefaultIdentity(.Identity)
                End With
            ElseIf TypeOf command Is SetDefaultColumnViewIdentity Then
                With DirectCast(command, SetDefaultColumnViewIdentity)
                    .Column.SetDefaultIdentity(.Identity)
                End With
            ElseIf TypeOf command Is AddInScopeRowViewGroups Then
                ' Row-view group commands get the shared row-group tracker so they act on the
                ' current group instances.
                commandDone = DirectCast(command, AddInScopeRowViewGroups).Execute(_rowGroupTracker)
            ElseIf TypeOf command Is RemoveInScopeRowViewGroups Then
                commandDone = DirectCast(command, RemoveInScopeRowViewGroups).Execute(_rowGroupTracker)
            ElseIf TypeOf command Is AddFilteredInRowViewGroups Then
                commandDone = DirectCast(command, AddFilteredInRowViewGroups).Execute(_rowGroupTracker)
            ElseIf TypeOf command Is RemoveFilteredInRowViewGroups Then
                commandDone = DirectCast(command, RemoveFilteredInRowViewGroups).Execute(_rowGroupTracker)
            Else
                Exit Sub
            End If

            If commandDone = False Then
                Exit Sub
            End If

            ' Same rule as the model path: an undo is reported only when createUndo is also True.
            If undoCommand = True Then
                If createUndo = True Then
                    '!	Fire undoable command undone event, if any.
                    RaiseEvent CommandUndone(Me,
                                             New CommandUndoneEventArgs(
                                             CommandLevel.ModelView,
                                             command.Undo))
                End If
            ElseIf createUndo = True AndAlso command.IsUndoable Then
                '! Fire undoable event, if any.
                RaiseEvent UndoableCommandDone(Me, New UndoableCommandDoneEventArgs(CommandLevel.ModelView,
                                                                                    command.Undo))
            End If
        End Sub

        ''' <summary>
        ''' The row tracker maps a possibly stale row to its current instance. The current row's
        ''' table is then resolved like any other table.
        ''' </summary>
        Private Function ResolveRowTable(ByVal row As DataModel.Row,
                                         ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model) As DataModel.Table
            Return ResolveTable(_rowTracker.GetCurrentRow(row, model).Table, model)
        End Function

        ''' <summary>
        ''' A table held by a command may have been disposed and recreated since the command was
        ''' built, for example by an undo. It is then swapped for the live table with the same key
        ''' value in the model. A table that is not disposed is returned as is.
        ''' </summary>
        Private Function ResolveTable(ByVal table As DataModel.Table,
                                      ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model) As DataModel.Table
            If table.IsDisposed Then
                model.Tables.TryGetTable(table.KeyValue, table)
            End If
            Return table
        End Function

        ''' <summary>
        ''' Finds rows of table whose cell in the given column meets the string test. existingRows =
        ''' Nothing searches the whole table. A non-Nothing existingRows narrows the result to those
        ''' rows.
        ''' </summary>
        Friend Shared Function FindRows(ByVal table As DataModel.Table,
                                        ByVal existingRows As RowCollection,
                                        ByVal columnIdentity As IdentityBase,
                                        ByVal [operator] As Query.StringOperator,
                                        ByVal caseSensitive As Boolean,
                                        ByVal value As String) As RowCollection

            Dim result As RowCollection

            ' An empty table, or an empty (non-Nothing) existingRows, always gives an empty
            ' result. An empty existingRows does not mean the whole table.
            If table.Rows.Count = 0 Then
                result = New RowCollection
                Return result
            End If

            If existingRows IsNot Nothing AndAlso existingRows.Count = 0 Then
                result = New RowCollection
                Return result
            End If

            ' A blank search value means "rows with no value in this column". The operator and
            ' case flag are not used in that case.
            If String.IsNullOrWhiteSpace(value) Then
                result = New RowCollection
                Dim column As DataModel.ColumnBase = table.Columns(columnIdentity.Key)

                If existingRows Is Nothing Then
                    For Each row As DataModel.Row In table.Rows
                        If Not row.Cells(column.Key).HasValue Then
                            result.Add(row)
                        End If
                    Next
                Else
                    For Each row As DataModel.Row In existingRows
                        ' Rows from other tables in existingRows are skipped, so a mixed
                        ' collection gives only this table's rows.
                        If row.Table Is table Then
                            If Not row.Cells(column.Key).HasValue Then
                                result.Add(row)
                            End If
                        End If
                    Next
                End If
            Else
                ' The table item limits the query to this table. The result is then intersected
                ' with existingRows. For example, rows {1,2,3} matched against existingRows
                ' {2,3,4} gives {2,3}.
                Dim rowQuery As New ModelRowQuery(table.Model)
                Dim stringItem As StringValueQueryItem
                Dim tableItem As New TableInstanceQueryItem(table)
                stringItem = New StringValueQueryItem(columnIdentity, [operator], caseSensitive, {value})
                rowQuery.AddQueryItem(tableItem)
                rowQuery.AddQueryItem(stringItem)
                result = Query.Engine.Run(rowQuery)

                If existingRows IsNot Nothing Then
                    result = existingRows.GetIntersection(result)
                End If
            End If

            Return result
        End Function

        ''' <summary>
        ''' Closes the command engine and releases resources.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Close()
            ' Acts on the shared instance whichever instance it is called on. After this, Create
            ' builds a fresh engine with new trackers.
            If _commandEngine IsNot Nothing Then
                _commandEngine._rowTracker = Nothing
                _commandEngine._rowGroupTracker = Nothing
                _commandEngine = Nothing
            End If
        End Sub

#End Region

#Region "Types"

        ''' <summary>
        ''' Handlers receive the engine itself as sender, typed as CommandEngine rather than Object.
        ''' </summary>
        Public Delegate Sub CommandUndoneEventHandler(ByVal sender As CommandEngine, ByVal e As CommandUndoneEventArgs)
        Public Delegate Sub EngineResetEventHandler(ByVal sender As CommandEngine, ByVal e As EventArgs)
        Public Delegate Sub EnterUndoScopeEventHandler(ByVal sender As CommandEngine, ByVal e As EventArgs)
        Public Delegate Sub ExitUndoScopeEventHandler(ByVal sender As CommandEngine, ByVal e As EventArgs)
        Public Delegate Sub UndoableCommandDoneEventHandler(ByVal sender As CommandEngine, ByVal e As UndoableCommandDoneEventArgs)

#End Region

    End Class

End Namespace
