' Reads and edits a containment hierarchy of model rows. Each contained row points to its
' container through a Contained By reference cell, and each container lists its members in a
' Contains reference cell. Lookups climb Contained By links: one step, up to a table with a given
' identity, or while skipping spatial tables. The recursive collectors walk down through Contains
' or up through Contained By, and stop at rows already in the result. Moving rows detaches them
' from their old containers, attaches them to the new one, then rewrites the derived type, name
' and storey-name text cells.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Commands
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns

Namespace Belritro.Simplebim.Developer.Core.Libraries.DC

    ''' <summary>
    ''' Holds only Shared members. The private constructor means no instance is ever created, so
    ''' every member is called through the class name.
    ''' </summary>
    Public Class ContainmentHelper

#Region "Constructors"

        Private Sub New()
            MyBase.New()
        End Sub

#End Region

#Region "Methods"

#Region "Identity value retrieval"


        ''' <summary>
        ''' Returns the first row in the item's Contained By cell. A Nothing or disposed item
        ''' returns False and leaves container as passed in. If Contained By references several
        ''' rows, only the first is returned, so callers always see a single parent.
        ''' </summary>
        Public Shared Function TryGetContainer(
            ByVal item As Row,
            ByRef container As Row) As Boolean

            If item Is Nothing OrElse item.IsDisposed Then
                Return False
            End If

            ' The Contained By identity is resolved from the item's own model on each call, not
            ' cached.
            Dim containedByIdentity As IdentityBase = Identities.GetIdentity(ContainmentIdentityKeys.ContainedBy, item.Model)
            Dim containedByRows As RowCollection = Nothing
            If item.Helper.TryGetReferencedRows(containedByIdentity, containedByRows) Then
                container = containedByRows.First
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Returns the item itself if its table carries the Site identity, otherwise the nearest
        ''' ancestor whose table does. The out parameter is named buildingStorey in all three
        ''' wrappers, but here it receives a site row.
        ''' </summary>
        Public Shared Function TryGetSite(
            ByVal item As Row,
            ByRef buildingStorey As Row) As Boolean

            Return ContainmentHelper.TryGetContainer(item, ContainmentIdentityKeys.Site, buildingStorey)
        End Function

        ''' <summary>
        ''' Same climb as TryGetSite, matching tables with the Building identity. The row returned
        ''' in buildingStorey is a building row.
        ''' </summary>
        Public Shared Function TryGetBuilding(
            ByVal item As Row,
            ByRef buildingStorey As Row) As Boolean

            Return ContainmentHelper.TryGetContainer(item, ContainmentIdentityKeys.Building, buildingStorey)
        End Function

        ''' <summary>
        ''' Same climb, matching the BuildingStorey identity. A row whose table is itself a building
        ''' storey table is returned unchanged.
        ''' </summary>
        Public Shared Function TryGetBuildingStorey(
            ByVal item As Row,
            ByRef buildingStorey As Row) As Boolean

            Return ContainmentHelper.TryGetContainer(item, ContainmentIdentityKeys.BuildingStorey, buildingStorey)
        End Function

        ''' <summary>
        ''' Climbs Contained By links by recursion until a row's table has the identity named by
        ''' containerKey. The starting row counts as a match. Example: door, contained by a wall,
        ''' contained by a storey; with the BuildingStorey key the door fails, the wall fails, the
        ''' storey matches and is returned. Running out of containers before a match returns False.
        ''' </summary>
        Public Shared Function TryGetContainer(
            ByVal item As Row,
            ByVal containerKey As String,
            ByRef container As Row) As Boolean

            ' A blank key cannot name an identity, so the climb is not started.
            If String.IsNullOrWhiteSpace(containerKey) Then
                Return False
            End If

            Dim parentRow As Row = Nothing
            If item.Table.Identities.Contains(containerKey) Then
                container = item
                Return True
            ElseIf TryGetContainer(item, parentRow) Then
                Return ContainmentHelper.TryGetContainer(parentRow, containerKey, container)
            End If
            Return False
        End Function

        ''' <summary>
        ''' Updates all Contained By identities of a model
        ''' </summary>
        ''' <param name="model"></param>
        ''' <remarks></remarks>
        Public Shared Sub UpdateContainedByInformation(
            ByVal model As Model)

            ' The three identities are resolved from the cube once and reused for every table.
            ' Tables with no Contained By column are skipped, so only tables whose rows can be
            ' contained receive the derived type and name columns.
            Dim containedByIdentity As IdentityBase = Identities.GetIdentity(ContainmentIdentityKeys.ContainedBy, model.Cube)
            Dim containedByTypeIdentity As IdentityBase = Identities.GetIdentity(ContainmentIdentityKeys.ContainedByType, model.Cube)
            Dim containedByNameIdentity As IdentityBase = Identities.GetIdentity(ContainmentIdentityKeys.ContainedByName, model.Cube)
            ' The IfcSpatialStructureElement classification found here is attached to every
            ' derived type and name column handled below.
            Dim anyClassification As ClassificationBase = Classifications.GetClassificationIdentity(ClassificationKeys.IfcSpatialStructureElement, model)

            For Each table As Table In model.Tables

                Dim containedByColumn As ColumnBase = Nothing
                If table.TryGetColumn(containedByIdentity, containedByColumn) Then

                    Dim containedByTypeColumn As ColumnBase = Nothing
                    ' A missing Contained By Type or Name column is created as a string column.
                    ' After this block, every table with a Contained By column also has both text
                    ' columns.
                    If Not table.TryGetColumn(containedByTypeIdentity, containedByTypeColumn) Then

                        containedByTypeColumn = table.Columns.Add(containedByTypeIdentity, ColumnType.String)

                    End If

                    Dim containedByNameColumn As ColumnBase = Nothing
                    If Not table.TryGetColumn(containedByNameIdentity, containedByNameColumn) Then

                        containedByNameColumn = table.Columns.Add(containedByNameIdentity, ColumnType.String)

                    End If

                    ' The classification is added on every run, to new columns and to columns that
                    ' already existed.
                    containedByTypeColumn.Classifications.Add(anyClassification)
                    containedByNameColumn.Classifications.Add(anyClassification)

                    For Each row As Row In table.Rows

                        ' The resolved columns are passed in so the per-row overload does no
                        ' lookups of its own. False makes the bulk refresh write cells directly,
                        ' without undo commands.
                        UpdateContainedByInformation(row, containedByColumn, containedByTypeColumn, containedByNameColumn, False)

                    Next
                End If

            Next
        End Sub

        ''' <summary>
        ''' Passing Nothing for all three columns makes the full overload look each one up by key in
        ''' the row's own table.
        ''' </summary>
        Public Shared Sub UpdateContainedByInformation(
            ByVal row As Row,
            ByVal undoable As Boolean)

            UpdateContainedByInformation(row, Nothing, Nothing, Nothing, undoable)
        End Sub

        ''' <summary>
        ''' Derives the container's class text and name from the row's Contained By cell and writes
        ''' them to the type and name cells. A list of zero references gives NotContained with no
        ''' name. Exactly one reference gives the result of GetContainerInfo on that parent. Two or
        ''' more give MultipleContainers with no name. Example: a wall referencing one storey row
        ''' gets that storey's class label and name.
        ''' </summary>
        Public Shared Sub UpdateContainedByInformation(
            ByVal containedRow As Row,
            ByVal containedByColumn As ColumnBase,
            ByVal containedByTypeColumn As ColumnBase,
            ByVal containedByNameColumn As ColumnBase,
            ByVal undoable As Boolean)

            ' These empty defaults are what remain when Contained By has no value. SetCellValue
            ' then removes both derived cells instead of storing blanks.
            Dim newTypeValue As String = String.Empty
            Dim newNameValue As String = String.Empty

            Dim model As Model = containedRow.Model

            If containedByColumn Is Nothing Then

                containedByColumn = containedRow.Table.Columns.Item(ContainmentIdentityKeys.ContainedBy)

            End If

            If containedByTypeColumn Is Nothing Then

                containedByTypeColumn = containedRow.Table.Columns.Item(ContainmentIdentityKeys.ContainedByType)

            End If

            If containedByNameColumn Is Nothing Then

                containedByNameColumn = containedRow.Table.Columns.Item(ContainmentIdentityKeys.ContainedByName)

            End If

            ' Get information about the new parent row
            Dim containedByCell As Cell = containedRow.Cells.Item(containedByColumn)
            ' The cast to ReferenceValueList happens only when the cell has a value. Case 0 covers
            ' a present but empty reference list.
            If containedByCell.HasNonEmptyValue Then

                Dim referenceList As ReferenceValueList = CType(containedByCell.Value, ReferenceValueList)

                Select Case referenceList.Count

                    Case 0
                        newTypeValue = ContainerClass.NotContained
                        newNameValue = String.Empty

                    Case 1
                        ' The reference is resolved through the model's helper. A result of
                        ' Nothing reaches GetContainerInfo, which reports NotContained.
                        Dim parentRow As Row = model.Helper.GetTableRow(referenceList.First)
                        GetContainerInfo(parentRow, newTypeValue, newNameValue)

                    Case Else

                        newTypeValue = ContainerClass.MultipleContainers
                        newNameValue = String.Empty


                End Select

            End If

            ' If an undo scope is already open, both writes join it and the caller keeps ownership
            ' of the scope. Otherwise this call opens its own scope and closes it, so the two cell
            ' changes undo as one step.
            If undoable Then

                Dim commandEngine As CommandEngine = CommandEngine.Create
                Dim inGroup As Boolean

                If commandEngine.IsInUndoScope Then
                    inGroup = True
                Else
                    commandEngine.BeginUndoScope()
                End If

                ' A non-Nothing engine makes SetCellValue submit SetCellValuesString commands
                ' instead of editing the cells directly.
                SetContainerObjectClassToRow(containedRow, containedByTypeColumn, newTypeValue, commandEngine)
                SetContainerNameToRow(containedRow, containedByNameColumn, newNameValue, commandEngine)
                If Not inGroup Then
                    commandEngine.EndUndoScope()
                End If
            Else

                ' Passing Nothing as the engine edits the cells directly and leaves no undo
                ' entries.
                SetContainerObjectClassToRow(containedRow, containedByTypeColumn, newTypeValue, Nothing)
                SetContainerNameToRow(containedRow, containedByNameColumn, newNameValue, Nothing)

            End If

        End Sub

        ''' <summary>
        ''' Builds the class label and display name shown on contained rows. The class is the name
        ''' of the table's identity from Identities, or the table name if there is none. Facility
        ''' tables take their name from the two facility properties. Other tables use TypeName if it
        ''' is non-blank, otherwise Name. If neither column exists, name keeps its incoming value,
        ''' so callers start it as String.Empty, as every caller here does.
        ''' </summary>
        Public Shared Sub GetContainerInfo(
            ByVal containerRow As Row,
            ByRef [class] As String,
            ByRef name As String)

            ' A Nothing container counts as not contained. This covers a reference the caller
            ' could not resolve.
            If containerRow Is Nothing Then

                [class] = ContainerClass.NotContained
                name = String.Empty

                Exit Sub

            End If

            Dim containerTable As Table = containerRow.Table

            Dim belritroIdentity As IdentityBase = Identities.GetBelritroIdentity(containerTable)

            ' A table without that identity uses its own name as the class label.
            If belritroIdentity Is Nothing Then

                [class] = containerTable.Name
            Else

                [class] = belritroIdentity.Name
            End If

            ' A facility table is recognised by its identity, not its table key, so any table
            ' carrying the Facility identity takes this naming branch.
            If containerTable.Identities.Contains(ContainmentIdentityKeys.Facility) Then

                Dim property1 As String = containerRow.Helper.GetString(ContainmentIdentityKeys.FacilityProperty1)
                Dim property2 As String = containerRow.Helper.GetString(ContainmentIdentityKeys.FacilityProperty2)

                ' Example: property1 "A" and property2 "B" give "A + B"; "A" and empty give "A";
                ' empty and "B" give "B"; both empty give an empty name.
                If Not String.IsNullOrEmpty(property1) Then

                    If Not String.IsNullOrEmpty(property2) Then

                        property2 = String.Format("{0} + {1}", property1, property2)

                    Else

                        property2 = property1

                    End If
                End If

                name = property2

            Else

                ' TypeName takes precedence over Name. Each column is read only if the table has
                ' it.
                If containerTable.Columns.Contains(ContainmentIdentityKeys.TypeName) Then

                    name = containerRow.Helper.GetString(ContainmentIdentityKeys.TypeName)

                End If

                ' Whitespace-only TypeName values fall through to Name, so a row with a blank type
                ' name still gets a readable label.
                If String.IsNullOrWhiteSpace(name) Then

                    If containerTable.Columns.Contains(ContainmentIdentityKeys.Name) Then

                        name = containerRow.Helper.GetString(ContainmentIdentityKeys.Name)

                    End If

                End If

            End If

        End Sub

        ''' <summary>
        ''' Writes the class text to the Contained By Type cell, looking the column up by key when
        ''' Nothing is passed. The lookup result is not checked here, but SetCellValue returns early
        ''' on a Nothing column, so a table without the column is left unchanged.
        ''' </summary>
        Public Shared Sub SetContainerObjectClassToRow(
            ByVal containedRow As Row,
            ByVal containedByTypeColumn As ColumnBase,
            ByVal newValue As String,
            ByVal commandEngine As CommandEngine)

            If containedByTypeColumn Is Nothing Then

                containedByTypeColumn = containedRow.Table.Columns.Item(ContainmentIdentityKeys.ContainedByType)
            End If

            SetCellValue(containedRow, containedByTypeColumn, newValue, commandEngine)
        End Sub

        ''' <summary>
        ''' Writes the Contained By Name cell using the same pattern. On the direct path a blank
        ''' newValue removes the cell instead of storing an empty string.
        ''' </summary>
        Public Shared Sub SetContainerNameToRow(
            ByVal containedRow As Row,
            ByVal containedByNameColumn As ColumnBase,
            ByVal newValue As String,
            ByVal commandEngine As CommandEngine)

            If containedByNameColumn Is Nothing Then

                containedByNameColumn = containedRow.Table.Columns.Item(ContainmentIdentityKeys.ContainedByName)
            End If
            If containedByNameColumn IsNot Nothing Then
                SetCellValue(containedRow, containedByNameColumn, newValue, commandEngine)
            End If
        End Sub

        ''' <summary>
        ''' Writes the building storey name cell of a single row. Recursion through contained rows
        ''' is handled by SetBuildingStoreyNameToRowRecursively, which calls this for each row.
        ''' </summary>
        Public Shared Sub SetBuildingStoreyNameToRow(
            ByVal containedRow As Row,
            ByVal buildingStoreyNameColumn As ColumnBase,
            ByVal newValue As String,
            ByVal commandEngine As CommandEngine)

            If buildingStoreyNameColumn Is Nothing Then

                buildingStoreyNameColumn = containedRow.Table.Columns.Item(ContainmentIdentityKeys.BuildingStoreyName)
            End If

            If buildingStoreyNameColumn IsNot Nothing Then
                SetCellValue(containedRow, buildingStoreyNameColumn, newValue, commandEngine)
            End If
        End Sub

        ''' <summary>
        ''' Moves the given rows to the new container
        ''' </summary>
        ''' <param name="rowsToMove">the rows to be moved</param>
        ''' <param name="newContainer">the container to which the rows will be moved</param>
        ''' <remarks></remarks>
        Public Shared Sub MoveRowsToNewContainer(
            ByVal rowsToMove As IEnumerable(Of Row),
            ByVal newContainer As Row,
            ByVal updateBuildingStoreyNames As Boolean,
            ByVal buildingStoreyNameColumn As StringColumn,
            ByVal model As Model,
            ByVal undoable As Boolean)

            ' Steps run in this order: gather fillings, detach every row from its current
            ' containers, attach all of them to newContainer, then rewrite the derived type, name
            ' and optional storey-name cells. commandEngine stays Nothing when undoable is False.
            ' That Nothing is what selects the direct-edit path in each helper below.
            Dim commandEngine As CommandEngine = Nothing
            Dim inGroup As Boolean

            Dim containerType As String = String.Empty
            Dim containerName As String = String.Empty
            Dim buildingStoreyName As String = String.Empty

            ' Same scope rule as the per-row update: join an open scope, or open one here and
            ' close it at the end.
            If undoable Then
                commandEngine = CommandEngine.Create
                If commandEngine.IsInUndoScope Then
                    inGroup = True
                Else
                    commandEngine.BeginUndoScope()
                End If
            End If

            ' Append fillings to rows to move, if any.

            Dim fillingsCollection1 As RowCollection
            ' Reused as the out argument for every TryGetFillings call. Its rows are merged into
            ' fillingsCollection1 before the next call overwrites it.
            Dim fillingsCollection2 As RowCollection = Nothing

            fillingsCollection1 = New RowCollection

            ' Fillings of each given row move with it and get the new container too. Only the
            ' given rows are searched for fillings; the fillings found are not searched again.
            For Each rowToMove As Row In rowsToMove

                If FillingHelper.TryGetFillings(rowToMove, fillingsCollection2) Then

                    fillingsCollection1.Merge(fillingsCollection2)
                End If
            Next

            ' Detaching and attaching both use this combined set of given rows plus their
            ' fillings, so the Contains edits stay consistent on both sides.
            Dim rowsCollection As New RowCollection(rowsToMove)
            rowsCollection.Merge(fillingsCollection1)

            ' Disconnect the rows from their existing container.

            DisconnectRowsFromCurrentContainer(rowsCollection, commandEngine, model)

            ' Connect to new rows to new container and get name values.

            ConnectRowsToNewContainer(newContainer, rowsCollection, commandEngine)

            ' The class and name are computed once from newContainer and written to every moved
            ' row, since all of them now share that container.
            GetContainerInfo(newContainer, containerType, containerName)

            ' Get building storey name.

            If updateBuildingStoreyNames Then

                ' A Nothing buildingStoreyNameColumn, or no storey found at or above newContainer,
                ' leaves the storey name empty. The writes below then clear the storey-name cells.
                GetBuildingStoreyName(newContainer, buildingStoreyNameColumn, buildingStoreyName)

            End If

            ' Set the new container, name and building storey name to the rows.

            If commandEngine Is Nothing Then

                ' Direct path: each moved row gets its type and name cells written one by one. The
                ' storey name is also written recursively down through Contains, stopping at rows
                ' in building storey tables.
                For Each row As Row In rowsCollection

                    SetContainerObjectClassToRow(row, Nothing, containerType, Nothing)
                    SetContainerNameToRow(row, Nothing, containerName, Nothing)
                    If updateBuildingStoreyNames Then

                        SetBuildingStoreyNameToRowRecursively(row, buildingStoreyName, Nothing)
                    End If
                Next

            Else

                ' Undo path: values are written in batches, one SetCellValuesString command per
                ' table that has the target column.
                Dim tableCollection As RowCollection = New RowCollection(rowsCollection)

                UpdateValuesOfContainerInfoColumn(tableCollection, ContainmentIdentityKeys.ContainedByType, containerType, commandEngine, model)
                UpdateValuesOfContainerInfoColumn(tableCollection, ContainmentIdentityKeys.ContainedByName, containerName, commandEngine, model)
                If updateBuildingStoreyNames Then

                    ' The storey name goes to every row under newContainer, found with
                    ' GetContainedRowsRecursive, not only the moved rows, so existing members are
                    ' rewritten too. This walk does not stop at building storey rows the way the
                    ' direct path does.
                    UpdateValuesOfContainerInfoColumn(GetContainedRowsRecursive(newContainer), ContainmentIdentityKeys.BuildingStoreyName, buildingStoreyName, commandEngine, model)
                End If
            End If

            ' The scope is closed only if it was opened here. A scope the caller opened stays open
            ' for the caller to close.
            If Not commandEngine Is Nothing Then

                If Not inGroup Then

                    commandEngine.EndUndoScope()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Merge container rows
        ''' </summary>
        ''' <param name="targetContainer">Row which is in the model</param>
        ''' <param name="containerToMerge">Row which is in the model or not in the model</param>
        ''' <remarks></remarks>
        Public Shared Sub MergeContainers(
            ByVal targetContainer As Row,
            ByVal containerToMerge As Row,
            ByVal undoable As Boolean)

            ' Wraps the single source in a one-element array so both overloads share the same
            ' merge logic.
            ContainmentHelper.MergeContainers(targetContainer, New Row() {containerToMerge}, undoable)
        End Sub

        ''' <summary>
        ''' Collects the members of every source container except the target and moves them to the
        ''' target in one MoveRowsToNewContainer call, without storey-name updates. Example: sources
        ''' A holding x and y, and B holding z, merged into T, move x, y and z together. The source
        ''' rows are not deleted here; they only lose their members.
        ''' </summary>
        Public Shared Sub MergeContainers(
            ByVal targetContainer As Row,
            ByVal sourceContainers As IEnumerable(Of Row),
            ByVal undoable As Boolean)

            Dim model As Model = targetContainer.Model

            Dim referencedRows As RowCollection = Nothing

            Dim movedRows As New RowCollection

            For Each containerToMerge As Row In sourceContainers

                ' Skipping the target prevents its own members from being moved onto itself.
                If containerToMerge = targetContainer Then

                    Continue For
                End If

                ' The out collection is reused for each source, and its contents are merged into
                ' movedRows before the next call.
                If containerToMerge.Helper.TryGetReferencedRows(ContainmentIdentityKeys.Contains, referencedRows) Then

                    movedRows.Merge(referencedRows)
                End If
            Next

            ' With no members to move, nothing is changed and no undo scope is opened.
            If movedRows.Count > 0 Then

                ContainmentHelper.MoveRowsToNewContainer(movedRows, targetContainer, False, Nothing, model, undoable)
            End If

        End Sub

        ''' <summary>
        ''' Sets the container's own name cell. Contained rows keep their old derived name until
        ''' UpdateContainerName is called for this container.
        ''' </summary>
        Public Shared Sub RenameContainer(
            ByVal containerRow As Row,
            ByVal nameColumn As StringColumn,
            ByVal newName As String,
            ByVal undoable As Boolean)

            Dim commandEngine As CommandEngine = Nothing
            Dim inGroup As Boolean

            If undoable Then
                commandEngine = CommandEngine.Create
                If commandEngine.IsInUndoScope Then
                    inGroup = True
                Else
                    commandEngine.BeginUndoScope()
                End If
            End If

            ' The undo path submits a single SetCellValuesString command. The direct path removes
            ' the cell for a blank name and stores it otherwise.
            If undoable Then

                Dim setCellValuesCommand As New SetCellValuesString(nameColumn, containerRow, newName)
                commandEngine.DoModelCommandWithUndo(containerRow.Model, setCellValuesCommand)

            Else

                If String.IsNullOrWhiteSpace(newName) Then

                    containerRow.Cells.Remove(nameColumn.Key)
                Else

                    containerRow.Cells.Add(nameColumn.Key, newName)
                End If
            End If

            If undoable Then
                If Not inGroup Then
                    commandEngine.EndUndoScope()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns the name column of the building storey table view when that table is in scope of
        ''' the model view, otherwise Nothing.
        ''' </summary>
        Public Shared Function GetBuildingStoreyNameColumnView(
            ByVal modelView As ModelView) As ColumnView

            Dim buildingStoreyTable As TableView = modelView.InScopeTables.Item(TableKeys.BuildingStorey)

            If buildingStoreyTable Is Nothing Then

                Return Nothing

            End If

            Return buildingStoreyTable.NameColumn

        End Function

        ''' <summary>
        ''' Unwraps the view column to its model column. The DirectCast requires the storey name
        ''' column to be a StringColumn and throws for any other column type.
        ''' </summary>
        Public Shared Function GetBuildingStoreyNameColumn(
            ByVal modelView As ModelView) As StringColumn

            Dim buildingStoreyNameColumnView As ColumnView = GetBuildingStoreyNameColumnView(modelView)

            If buildingStoreyNameColumnView Is Nothing Then

                Return Nothing

            End If

            Return DirectCast(buildingStoreyNameColumnView.ModelColumn, StringColumn)

        End Function

        ''' <summary>
        ''' Get recursively all contained elements of the container.
        ''' </summary>
        ''' <param name="containerRow"></param>
        ''' <returns>All contained elements of the container.</returns>
        Public Shared Function GetContainedRowsRecursive(
            ByVal containerRow As Row) As RowCollection

            ' False for addRoot keeps the container itself out of the result, so only its
            ' descendants are collected.
            Dim result As New RowCollection
            GetRowsRecursive(containerRow, False, result)

            Return result
        End Function

        ''' <summary>
        ''' Update the container name of its children
        ''' </summary>
        ''' <param name="containerRow"></param>
        ''' <param name="nameColumn"></param>
        ''' <remarks></remarks>
        Public Shared Sub UpdateContainerName(
            ByVal containerRow As Row,
            ByVal nameColumn As StringColumn)

            Dim containeesAsRows As RowCollection = Nothing

            Dim containerType As String = String.Empty
            Dim containerName As String = String.Empty

            ' Only direct members get the new Contained By Name. When the container is a building
            ' storey, the storey name is also pushed down through the members' own members. All
            ' writes are direct and create no undo entries.
            If containerRow.Helper.TryGetReferencedRows(ContainmentIdentityKeys.Contains, containeesAsRows) Then

                ' The name comes from GetContainerInfo, so members receive the same label
                ' MoveRowsToNewContainer would write for this container.
                GetContainerInfo(containerRow, containerType, containerName)

                For Each containeeAsRow As Row In containeesAsRows

                    SetContainerNameToRow(containeeAsRow, Nothing, containerName, Nothing)
                    If containerRow.Table.Identities.Contains(ContainmentIdentityKeys.BuildingStorey) Then

                        SetBuildingStoreyNameToRowRecursively(containeeAsRow, containerName, Nothing)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Tries to get the topmost container row in the container hierarchy.
        ''' </summary>
        ''' <param name="row">The starting row for the search.</param>
        ''' <param name="container">Output: The container row on success, Nothing on failure.</param>
        ''' <returns>True: Success, False: Failure.</returns>
        ''' <remarks></remarks>
        Public Shared Function TryGetContainerRow(
            ByVal row As Row,
            ByVal getTopmostContainer As Boolean,
            ByRef container As Row) As Boolean

            ' Passing Nothing as the table means any container qualifies at every step.
            Return TryGetContainerRow(row, Nothing, getTopmostContainer, container)
        End Function

        ''' <summary>
        ''' Tries to get the topmost container row in the container hierarchy.
        ''' </summary>
        ''' <param name="row">The starting row for the search.</param>
        ''' <param name="containerTable">Provides a means to specify a particular table
        ''' for the container.</param>
        ''' <param name="container">Output: The container row on success, Nothing on failure.</param>
        ''' <returns>True: Success, False: Failure.</returns>
        ''' <remarks></remarks>
        Public Shared Function TryGetContainerRow(
            ByVal row As Row,
            ByVal containerTable As Table,
            ByVal getTopmostContainer As Boolean,
            ByRef container As Row) As Boolean

            ' Climbs Contained By links, always following the first referenced container. With no
            ' table: the immediate container, or the last one reachable when getTopmostContainer
            ' is set. With a table: the first ancestor in that table, or the highest one in it
            ' when topmost is requested. Example: door, wall, storey, building; no table and
            ' topmost gives the building, storey table and not topmost gives the storey. Rows in
            ' other tables are passed through.
            Dim containedByIdentity As IdentityBase = Identities.GetIdentity(ContainmentIdentityKeys.ContainedBy, row.Table.Cube)
            Dim containers As RowCollection = Nothing

            Dim currentRow As Row = row
            ' The climb ends when the current table has no Contained By column, the cell has no
            ' container, or an exit condition below is met.
            Do While currentRow.Table.Columns.Contains(containedByIdentity.Key)
                If Not currentRow.Helper.TryGetReferencedRows(containedByIdentity, containers) OrElse containers.Count = 0 Then

                    Exit Do
                End If

                currentRow = containers.First

                Dim exitLoop = False

                If containerTable Is Nothing Then

                    container = currentRow
                    exitLoop = Not getTopmostContainer

                ElseIf currentRow.Table = containerTable Then

                    container = currentRow

                    If getTopmostContainer Then

                        exitLoop = False
                    Else

                        exitLoop = True
                    End If
                End If

                If exitLoop Then

                    Exit Do
                End If
            Loop

            ' container is assigned only on a match, so callers pass it in as Nothing. That
            ' incoming Nothing is what turns "no match" into False.
            If container Is Nothing Then

                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Tries to get the topmost non-spatial container row in the container hierarchy.
        ''' </summary>
        ''' <param name="row">The starting row for the search.</param>
        ''' <param name="container">Output: The "non-spatial" container row on success, Nothing on failure.</param>
        ''' <returns>True: Success, False: Failure.</returns>
        ''' <remarks>"Non-spatial" means: The spatial structure (Facility/Building storey/Building/Site) is ignored.</remarks>
        Public Shared Function TryGetNonSpatialContainerRow(
            ByVal row As Row,
            ByVal level As Integer,
            ByRef container As Row) As Boolean

            ' Climbs Contained By links and stops before the first row in a facility, building
            ' storey, building, site or facility type table. It returns the highest non-spatial
            ' ancestor reached. A level of 1 returns the immediate container, 2 the one above, and
            ' 0 or a negative value climbs without limit. Example: bolt, beam, assembly, storey;
            ' level 0 gives the assembly, level 1 gives the beam.
            Dim maxLevelContainerRow As Row = Nothing
            Dim currentRow As Row

            Dim containedByIdentity As IdentityBase = Identities.GetIdentity(ContainmentIdentityKeys.ContainedBy, row.Table.Cube)
            Dim containers As RowCollection = Nothing

            Dim spatialTableKeys As List(Of Integer) = Nothing

            currentRow = row

            Dim counter As Integer = 0

            Do While currentRow.Table.Columns.Contains(containedByIdentity.Key)
                If Not currentRow.Helper.TryGetReferencedRows(containedByIdentity, containers) OrElse containers.Count = 0 Then

                    Exit Do
                End If

                currentRow = containers.First

                ' The spatial table keys are built on the first hop only. A row with no container
                ' never looks these tables up.
                If spatialTableKeys Is Nothing Then

                    spatialTableKeys = New List(Of Integer)(5)
                    ' The facility table is looked up with ContainmentIdentityKeys.Facility. The
                    ' other four tables are looked up with TableKeys.
                    spatialTableKeys.Add(row.Model.Tables(ContainmentIdentityKeys.Facility).KeyValue)
                    spatialTableKeys.Add(row.Model.Tables(TableKeys.BuildingStorey).KeyValue)
                    spatialTableKeys.Add(row.Model.Tables(TableKeys.Building).KeyValue)
                    spatialTableKeys.Add(row.Model.Tables(TableKeys.Site).KeyValue)
                    spatialTableKeys.Add(row.Model.Tables(TableKeys.FacilityType).KeyValue)
                End If

                ' A spatial row ends the climb before it is recorded, so the result is never a
                ' spatial row.
                If spatialTableKeys.Contains(currentRow.TableKeyValue) Then

                    Exit Do
                End If

                maxLevelContainerRow = currentRow
                counter += 1

                ' counter counts the non-spatial hops taken. Example: with level 2 the loop stops
                ' right after the second non-spatial container is recorded.
                If level >= 1 AndAlso counter = level Then

                    Exit Do
                End If
            Loop

            ' False when the row has no container or its first container is already spatial.
            ' container is then left as passed in.
            If maxLevelContainerRow Is Nothing Then

                Return False
            End If

            container = maxLevelContainerRow
            Return True
        End Function

        ''' <summary>
        ''' Checks whether row can contain other rows.
        ''' </summary>
        ''' <param name="row">The row to be checked.</param>
        ''' <returns>True: The row can be a container, False: A container column is missing.</returns>
        ''' <remarks></remarks>
        Public Shared Function RowCanBeContainer(
            ByVal row As Row) As Boolean

            ' Only checks that the table has a Contains column. The column's type and the cell's
            ' content are not checked, unlike in RowIsContainer.
            Return row.Table.Columns.Contains(ContainmentIdentityKeys.Contains)
        End Function

        ''' <summary>
        ''' Checks whether row is a container, i.e. whether the "Contains" cell has a non-empty value.
        ''' </summary>
        ''' <param name="row">The row to be checked.</param>
        ''' <returns>True: The row is a container, False: The row is not a container.</returns>
        ''' <remarks></remarks>
        Public Shared Function RowIsContainer(
            ByVal row As Row) As Boolean

            Dim containsColumn As ColumnBase = Nothing

            ' The Contains column must be a reference column with Aggregation type. A column of
            ' any other shape counts as not a container, even when its cell holds data.
            If row.Table.TryGetColumn(ContainmentIdentityKeys.Contains, containsColumn) AndAlso
                containsColumn.ColumnType = ColumnType.Reference AndAlso
                containsColumn.AggregationType = AggregationType.Aggregation Then

                Return row.Cells.Item(containsColumn).HasNonEmptyValue

            End If

            Return False

        End Function

        ''' <summary>
        ''' Checks whether row can be held by other rows.
        ''' </summary>
        ''' <param name="row">The row to be checked.</param>
        ''' <returns>True: The row can be contained, False: A contained by column is missing.</returns>
        ''' <remarks></remarks>
        Public Shared Function RowCanBeContained(
            ByVal row As Row) As Boolean

            ' Only checks that the table has a Contained By column. Whether the row is actually
            ' contained is answered by RowIsContained.
            Return row.Table.Columns.Contains(ContainmentIdentityKeys.ContainedBy)
        End Function

        ''' <summary>
        ''' Checks whether row is a contained, i.e. whether the "Contained By" cell has a non-empty value.
        ''' </summary>
        ''' <param name="row">The row to be checked.</param>
        ''' <returns>True: The row is contained, False: The row is not contained.</returns>
        ''' <remarks></remarks>
        Public Shared Function RowIsContained(
            ByVal row As Row) As Boolean

            Dim containedByColumn As ColumnBase = Nothing

            ' Only the reference column type is checked here. Unlike RowIsContainer, the
            ' aggregation type is not required.
            If row.Table.TryGetColumn(ContainmentIdentityKeys.ContainedBy, containedByColumn) AndAlso
                containedByColumn.ColumnType = ColumnType.Reference Then

                Return row.Cells.Item(containedByColumn).HasNonEmptyValue

            End If

            Return False

        End Function


#End Region

#Region "Private methods"

        ''' <summary>
        ''' Set the value of a cell
        ''' </summary>
        ''' <param name="row"></param>
        ''' <param name="parameterColumn"></param>
        ''' <param name="newStringValue"></param>
        ''' <param name="commandEngine"></param>
        ''' <remarks></remarks>
        Private Shared Sub SetCellValue(
            ByVal row As Row,
            ByVal parameterColumn As ColumnBase,
            ByVal newStringValue As String,
            ByVal commandEngine As CommandEngine)

            ' A Nothing or disposed row or column turns the write into a no-op. This lets callers
            ' pass a column looked up by key that the table may not have.
            If row Is Nothing OrElse row.IsDisposed OrElse
                parameterColumn Is Nothing OrElse parameterColumn.IsDisposed Then
                Exit Sub
            End If

            If commandEngine Is Nothing Then

                ' The direct path never stores blank strings: empty or whitespace-only values
                ' remove the cell, so an empty derived value reads as no value.
                If String.IsNullOrWhiteSpace(newStringValue) Then

                    row.Cells.Remove(parameterColumn.Key)

                Else

                    row.Cells.Add(parameterColumn.Key, newStringValue)
                End If

            Else

                ' The undo path passes the value to SetCellValuesString unchanged, and the engine
                ' applies the command against the row's model.
                Dim command As New SetCellValuesString(parameterColumn, row, newStringValue)

                commandEngine.DoModelCommandWithUndo(row.Model, command)
            End If
        End Sub

        ''' <summary>
        ''' Updates the selected dynamic column with the given value and adds a new value if not existing
        ''' </summary>
        ''' <param name="rows"></param>
        ''' <param name="identityKey"></param>
        ''' <param name="value"></param>
        ''' <param name="commandEngine"></param>
        ''' <param name="model"></param>
        ''' <remarks></remarks>
        Private Shared Sub UpdateValuesOfContainerInfoColumn(
            ByVal rows As RowCollection,
            ByVal identityKey As String,
            ByVal value As String,
            ByVal commandEngine As CommandEngine,
            ByVal model As Model)

            ' An identity missing from the cube makes the whole call a no-op. On the undo path,
            ' rows are grouped by table and one command is issued per table that has a column for
            ' the identity. Example: ten rows spread over three tables give at most three
            ' commands. Tables without the column are skipped.
            Dim identity As IdentityBase = model.Cube.Identities.Item(identityKey)

            If identity Is Nothing Then

                Exit Sub
            End If

            Dim column As ColumnBase = Nothing

            If commandEngine Is Nothing Then

                For Each row As Row In rows

                    If Not row.IsDisposed Then

                        ' The following command must not be undoable!

                        If String.IsNullOrWhiteSpace(value) Then

                            row.Cells.Remove(column.Key)

                        Else

                            row.Cells.Add(column.Key, value)
                        End If
                    End If
                Next
            Else

                ' Grouping by table lets each SetCellValuesString command target one column with a
                ' bucket of rows from that table.
                Dim bucketsByTable As Dictionary(Of Table, RowBucket) = rows.GetBucketsByTable

                For Each item As KeyValuePair(Of Table, RowBucket) In bucketsByTable

                    ' column is overwritten by each TryGetColumn call, so it always belongs to the
                    ' table of the current bucket when the command is built.
                    If item.Key.TryGetColumn(identity, column) Then

                        Dim command As New SetCellValuesString(column, item.Value, value)
                        commandEngine.DoModelCommandWithUndo(model, command)

                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Disconnect the rows from their current container
        ''' </summary>
        ''' <param name="rowsToDisconnect">the rows to be disconnected</param>
        ''' <param name="commandEngine">the commandEngine</param>
        ''' <param name="model">the model</param>
        ''' <remarks></remarks>
        Private Shared Sub DisconnectRowsFromCurrentContainer(
            ByVal rowsToDisconnect As IEnumerable(Of Row),
            ByVal commandEngine As CommandEngine,
            ByVal model As Model)

            ' Groups the rows by each container they currently reference, so each old container's
            ' Contains list is edited only once. Example: a and b in X, c in Y give X with a, b
            ' and Y with c, so two updates. A row referencing several containers is removed from
            ' each of them. Only Contains cells are edited; no method in this class writes a
            ' Contained By cell.
            Dim referenceListOfCurrentContainer As ReferenceValueList = Nothing

            Dim containsIdentity As IdentityBase = Identities.GetIdentity(ContainmentIdentityKeys.Contains, model)
            Dim containedByIdentity As IdentityBase = Identities.GetIdentity(ContainmentIdentityKeys.ContainedBy, model)

            ' The dictionary maps each old container row to the rows that must leave its Contains
            ' list.
            Dim containers As New Dictionary(Of Row, RowCollection)

            ' Create row collection for the update

            Dim collection As RowCollection = Nothing
            Dim currentContainers As RowCollection = Nothing

            For Each row As Row In rowsToDisconnect

                If row.Helper.TryGetReferencedRows(containedByIdentity, currentContainers) Then

                    For Each container As Row In currentContainers

                        If Not containers.TryGetValue(container, collection) Then

                            collection = New RowCollection
                            containers.Add(container, collection)
                        End If

                        collection.Add(row)
                    Next
                End If
            Next

            For Each item As KeyValuePair(Of Row, RowCollection) In containers

                Dim rowToUpdate As Row = item.Key
                Dim collectionToUpdate As RowCollection = item.Value

                ' Update the container of the rowToUpdate

                If rowToUpdate.Helper.TryGetReferenceValueList(containsIdentity, referenceListOfCurrentContainer) Then

                    ' The direct path removes references from the list held by the cell itself,
                    ' changing the cell without a command.
                    If commandEngine Is Nothing Then

                        For Each relatedRow As Row In collectionToUpdate

                            referenceListOfCurrentContainer.Remove(relatedRow.Reference, True)
                        Next
                    Else

                        ' The undo path clones the list first, so the live cell value stays
                        ' untouched until SetCellValues replaces it with the edited copy.
                        referenceListOfCurrentContainer = referenceListOfCurrentContainer.Clone

                        For Each relatedRow As Row In collectionToUpdate

                            referenceListOfCurrentContainer.Remove(relatedRow.Reference, True)
                        Next

                        ' Create a command and submit the command to the model

                        Dim column As ColumnBase = rowToUpdate.Table.Columns.Item(containsIdentity.Key)

                        Dim command As New SetCellValues(column, rowToUpdate, referenceListOfCurrentContainer)
                        commandEngine.DoModelCommandWithUndo(model, command)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Connect the rows to their new container
        ''' </summary>
        ''' <param name="newContainer">the container to which the rows will be moved</param>
        ''' <param name="rowsToConnect">the rows to be connected</param>
        ''' <param name="commandEngine">the commandEngine</param>
        ''' <remarks></remarks>
        Private Shared Sub ConnectRowsToNewContainer(
            ByVal newContainer As Row,
            ByVal rowsToConnect As IEnumerable(Of Row),
            ByVal commandEngine As CommandEngine)

            ' Update the container of the rows

            Dim referenceListOfNewContainer As ReferenceValueList = Nothing

            ' Adds each row's reference to the new container's Contains list, skipping references
            ' already present, so moving a row into its current container adds nothing twice. The
            ' direct path edits the stored list. The undo path edits a clone and submits it
            ' through SetCellValues.
            Dim isStructureTable As Boolean = newContainer.Table.Identities.Contains(ContainmentIdentityKeys.Facility)

            Dim column As ColumnBase = newContainer.Table.Columns.Item(ContainmentIdentityKeys.Contains)

            ' A container with no Contains value starts from a new, empty list.
            If Not newContainer.Helper.TryGetReferenceValueList(column, referenceListOfNewContainer) Then

                referenceListOfNewContainer = New ReferenceValueList
            End If

            If commandEngine Is Nothing Then

                For Each relatedRow As Row In rowsToConnect

                    If Not referenceListOfNewContainer.Contains(relatedRow.Reference) Then

                        referenceListOfNewContainer.Add(relatedRow.Reference)
                    End If
                Next

                ' Only a list that IsConnected reports as not connected is added as the cell
                ' value. The list read from an existing cell was already edited above.
                If Not referenceListOfNewContainer.IsConnected Then

                    ' The following command must not be undoable!

                    newContainer.Cells.Add(column.Key, referenceListOfNewContainer)
                End If
            Else

                ' Cloning keeps the stored list unchanged until the command runs, so undo can
                ' restore the earlier value.
                Dim cellValueOfNewContainer As ReferenceValueList = referenceListOfNewContainer.Clone

                For Each relatedRow As Row In rowsToConnect

                    If Not cellValueOfNewContainer.Contains(relatedRow.Reference) Then

                        cellValueOfNewContainer.Add(relatedRow.Reference)
                    End If
                Next

                Dim command As New SetCellValues(column, newContainer, cellValueOfNewContainer)
                commandEngine.DoModelCommandWithUndo(newContainer.Model, command)
            End If
        End Sub

        ''' <summary>
        ''' Get recursively all contained elements of the container and set the building storey name.
        ''' </summary>
        ''' <param name="rowToSet"></param>
        ''' <param name="buildingStoreyName"></param>
        ''' <param name="commandEngine"></param>
        ''' <remarks></remarks>
        Private Shared Sub SetBuildingStoreyNameToRowRecursively(
            ByVal rowToSet As Row,
            ByVal buildingStoreyName As String,
            ByVal commandEngine As CommandEngine)

            ' Writes the storey name depth-first to a row and everything below it through
            ' Contains. It stops at rows in building storey tables, so a nested storey and its
            ' members keep their own name. A storey row passed in directly is left unchanged, as
            ' are its members.
            Dim containeesAsRows As RowCollection = Nothing

            If Not rowToSet.Table.Identities.Contains(ContainmentIdentityKeys.BuildingStorey) Then

                SetBuildingStoreyNameToRow(rowToSet, Nothing, buildingStoreyName, commandEngine)

                If rowToSet.Helper.TryGetReferencedRows(ContainmentIdentityKeys.Contains, containeesAsRows) Then

                    For Each containee As Row In containeesAsRows

                        SetBuildingStoreyNameToRowRecursively(containee, buildingStoreyName, commandEngine)
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Tries to get the building storey name from the row.
        ''' </summary>
        ''' <param name="row">The source row.</param>
        ''' <param name="buildingStoreyNameColumn">The building storey name column (maybe Nothing).</param>
        ''' <param name="buildingStoreyName">Output: The storey name on success.</param>
        ''' <remarks></remarks>
        Private Shared Sub GetBuildingStoreyName(
            ByVal row As Row,
            ByVal buildingStoreyNameColumn As StringColumn,
            ByRef buildingStoreyName As String)

            ' Returns an empty name when no storey name column is supplied or no building storey
            ' is found at or above the row. Otherwise it reads the column from the storey that
            ' TryGetBuildingStorey finds, which is the row itself if the row is a storey.
            Dim buildingStorey As Row = Nothing

            If buildingStoreyNameColumn Is Nothing Then

                buildingStoreyName = String.Empty
            ElseIf Not TryGetBuildingStorey(row, buildingStorey) Then

                buildingStoreyName = String.Empty
            Else

                buildingStoreyName = buildingStorey.Helper.GetString(buildingStoreyNameColumn)
            End If
        End Sub

        ''' <summary>
        ''' Collects the rows below containerRow depth-first through Contains. The check on entry
        ''' skips rows already collected, so a row reached twice is walked once. When addRoot is
        ''' False the root is walked but not added, so a reference back to it later adds it as an
        ''' ordinary member.
        ''' </summary>
        Private Shared Sub GetRowsRecursive(
            ByVal containerRow As Row,
            ByVal addRoot As Boolean,
            ByVal rowCollection As RowCollection)

            Dim containedRows As RowCollection = Nothing

            If Not rowCollection.Contains(containerRow) Then

                If addRoot Then

                    rowCollection.Add(containerRow)
                End If

                If containerRow.Helper.TryGetReferencedRows(ContainmentIdentityKeys.Contains, containedRows) Then

                    For Each containedRow As Row In containedRows

                        GetRowsRecursive(containedRow, True, rowCollection)
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Follows Contains references in the view, but only through rows the model view filters
        ''' in. Rows outside the view are neither returned nor descended through. Each row view is
        ''' added before its subtree, and the Contains check stops a second visit. The starting row
        ''' is not added unless a reference leads back to it.
        ''' </summary>
        Public Shared Sub GetContainedRowViewsRecursive(
            ByVal container As RowView,
            ByVal result As RowViewCollection)

            Dim rowList As ReferenceValueList = Nothing
            Dim containedRows As RowViewCollection = Nothing

            ' The Contains column must be in scope of the table view, not merely present in the
            ' model table.
            If container.Table.InScopeColumns.Contains(ContainmentIdentityKeys.Contains) AndAlso container.ModelRow.Helper.TryGetReferenceValueList(ContainmentIdentityKeys.Contains, rowList) Then

                containedRows = container.Table.ModelView.GetFilteredInRowCollection(rowList)

                For Each containedRowView As RowView In containedRows

                    If Not result.Contains(containedRowView) Then

                        result.Add(containedRowView)
                        ContainmentHelper.GetContainedRowViewsRecursive(containedRowView, result)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Optionally adds the root, then adds its descendants in the view, optionally only those
        ''' whose model row has 3D reference geometry. Returns whether anything was added, by
        ''' comparing counts. With the geometry filter, a row without geometry is skipped but its
        ''' descendants are still searched, so its parts can still be added. Example: result starts
        ''' with 2 rows, 3 are added, True is returned.
        ''' </summary>
        Public Shared Function TryAddContainedRowViewsRecursive(
            ByVal container As RowView,
            ByVal includeRootRow As Boolean,
            ByVal onlyRowsWithReferenceGeometry As Boolean,
            ByVal result As RowViewCollection) As Boolean

            Dim rowList As ReferenceValueList = Nothing
            Dim containedRows As RowViewCollection = Nothing
            ' Rows already present in result count toward startCount, so a second call with the
            ' same collection adds nothing and returns False.
            Dim startCount As Integer = result.Count

            If includeRootRow Then

                If onlyRowsWithReferenceGeometry Then

                    If container.ModelRow.HasReferenceGeometry3D Then

                        result.Add(container)
                    End If
                Else

                    result.Add(container)
                End If
            End If

            If container.Table.InScopeColumns.Contains(ContainmentIdentityKeys.Contains) AndAlso container.ModelRow.Helper.TryGetReferenceValueList(ContainmentIdentityKeys.Contains, rowList) Then

                containedRows = container.Table.ModelView.GetFilteredInRowCollection(rowList)

                For Each containedRowView As RowView In containedRows

                    If Not result.Contains(containedRowView) Then

                        If onlyRowsWithReferenceGeometry Then

                            If containedRowView.ModelRow.HasReferenceGeometry3D Then

                                result.Add(containedRowView)
                            End If
                        Else

                            result.Add(containedRowView)
                        End If

                        ' With the filter on, descendants are gathered into a separate collection
                        ' because GetContainedRowViewsRecursive adds rows without checking
                        ' geometry. Each one is then added only if it has geometry.
                        If onlyRowsWithReferenceGeometry Then

                            Dim descendants As New RowViewCollection
                            ContainmentHelper.GetContainedRowViewsRecursive(containedRowView, descendants)

                            For Each descendant As RowView In descendants

                                If Not result.Contains(descendant) AndAlso descendant.ModelRow.HasReferenceGeometry3D Then

                                    result.Add(descendant)
                                End If
                            Next
                        Else

                            ContainmentHelper.GetContainedRowViewsRecursive(containedRowView, result)
                        End If
                    End If
                Next
            End If

            Return (result.Count > startCount)
        End Function

        ''' <summary>
        ''' Climbs Contained By references in the view and collects every ancestor view row once.
        ''' Unlike the single-path lookups above, it follows every referenced container, not just
        ''' the first.
        ''' </summary>
        Public Shared Sub GetContainerRowViewsRecursive(
            ByVal contained As RowView,
            ByVal result As RowViewCollection)

            Dim rowList As ReferenceValueList = Nothing
            Dim containerRows As RowViewCollection = Nothing

            If contained.Table.InScopeColumns.Contains(ContainmentIdentityKeys.ContainedBy) AndAlso contained.ModelRow.Helper.TryGetReferenceValueList(ContainmentIdentityKeys.ContainedBy, rowList) Then

                containerRows = contained.Table.ModelView.GetFilteredInRowCollection(rowList)

                For Each containerRowView As RowView In containerRows

                    If Not result.Contains(containerRowView) Then

                        result.Add(containerRowView)
                        ContainmentHelper.GetContainerRowViewsRecursive(containerRowView, result)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Walks down through Contains over model rows, with no view filtering, resolving
        ''' references in the container's model. Rows are added before their subtrees, so results
        ''' come in pre-order, and a row already in result is skipped together with its subtree. The
        ''' caller supplies the collection, which may already hold rows.
        ''' </summary>
        Public Shared Sub GetContainedRowsRecursive(
            ByVal container As Row,
            ByVal result As RowCollection)

            Dim rowList As ReferenceValueList = Nothing

            If container.Table.Columns.Contains(ContainmentIdentityKeys.Contains) AndAlso container.Helper.TryGetReferenceValueList(ContainmentIdentityKeys.Contains, rowList) Then

                For Each containedRow As Row In rowList.Rows(container.Model)

                    If Not result.Contains(containedRow) Then

                        result.Add(containedRow)
                        ContainmentHelper.GetContainedRowsRecursive(containedRow, result)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Works on model rows rather than view rows. Collects every ancestor reached through
        ''' Contained By, following all referenced containers and adding each one once, with no view
        ''' filtering.
        ''' </summary>
        Public Shared Sub GetContainerRowViewsRecursive(
            ByVal contained As Row,
            ByVal result As RowCollection)

            Dim rowList As ReferenceValueList = Nothing

            If contained.Table.Columns.Contains(ContainmentIdentityKeys.ContainedBy) AndAlso contained.Helper.TryGetReferenceValueList(ContainmentIdentityKeys.ContainedBy, rowList) Then

                For Each containerRow As Row In rowList.Rows(contained.Model)

                    If Not result.Contains(containerRow) Then

                        result.Add(containerRow)
                        ContainmentHelper.GetContainerRowViewsRecursive(containerRow, result)
                    End If
                Next
            End If
        End Sub

#End Region

#End Region

    End Class
End Namespace
