' Writes the reference columns of a source row onto an IFC engine instance, and follows those
' references to export the rows they point at. SyncReferenceCell turns reference values into
' instance handles taken from _instanceIds. It either sets a single attribute or fills an
' aggregate, and reuses the aggregate recorded in RowLinks when the row has one. SyncReferenceRows
' walks the same references and sends each target either to ProcessRowEntry as an in-scope view or
' to ExportRow as a model table row. HasExportableCells filters property rows, caching their value
' and unit cells in CellsByRow, and the identity helpers let ProcessAttribute decide whether a
' column is written through its metadata or accepted by its value type.
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex

Namespace IfcExport
    Partial Friend NotInheritable Class IfcExporter
        ''' <summary>
        ''' Maps a row's source key, from GetRowSourceKey, to the key of the column holding its
        ''' value; HasExportableCells indexes it directly, so a source key with no entry throws
        ''' KeyNotFoundException.
        ''' </summary>
        Private PropertyValues As Dictionary(Of String, String)

        ''' <summary>
        ''' Returns silently for non-IFC columns, columns without an identity for the current IFC
        ''' version, and rows of WallTable; only Reference-type columns write anything.
        ''' </summary>
        Friend Sub SyncReferenceCell(instance As Long, sourceRow As Row, column As ColumnBase)
            If Not IsIfcColumn(column) Then
                Exit Sub
            End If
            Dim identity As IdentityBase
            identity = Nothing
            If Not Identities.TryGetIfcIdentity(column, _ifcVersion, identity) Then
                Exit Sub
            End If
            If sourceRow.Table Is WallTable Then
                Exit Sub
            End If
            Dim link As RowEntries.RowEntry
            Select Case column.ColumnType
                Case ColumnType.Reference
                    ' An empty cell falls through to the last Else, where only list columns get an
                    ' empty aggregate.
                    If sourceRow.Cells(column.Key).Status = CellStatus.HasValue Then
                        If TypeOf sourceRow.Cells(column.Key).Value Is ReferenceValue Then
                            Dim reference As ReferenceValue
                            reference = Nothing
                            reference = DirectCast(sourceRow.Cells(column.Key).Value, ReferenceValue)
                            ' A single reference is written only when its target already has an
                            ' instance handle and the source row has no RowLinks entry; otherwise
                            ' the attribute stays unset, so targets must be exported before this
                            ' runs.
                            If _instanceIds.ContainsKey(reference.RowKey.Value) Then
                                link = Nothing
                                If Not RowLinks.TryGetValue(sourceRow, link) Then
                                    IfcEngine.sdaiPutAttrBN(instance, identity.Name, IfcEngine.sdaiINSTANCE, _instanceIds(reference.RowKey.Value))
                                End If
                            End If
                        Else
                            If TypeOf sourceRow.Cells(column.Key).Value Is ReferenceValueList Then
                                Dim references As ReferenceValueList
                                references = Nothing
                                references = DirectCast(sourceRow.Cells(column.Key).Value, ReferenceValueList)
                                Dim hasInstance As Boolean
                                hasInstance = False
                                ' The first pass only checks whether at least one target has a
                                ' handle, so an aggregate is created or reused only when something
                                ' will be appended to it.
                                For Each item As ReferenceValue In references
                                    If _instanceIds.ContainsKey(item.RowKey.Value) Then
                                        hasInstance = True
                                        Exit For
                                    End If
                                Next
                                If hasInstance Then
                                    link = Nothing
                                    Dim isLinked As Boolean
                                    isLinked = False
                                    ' A linked row reuses link.Index as the aggregate handle
                                    ' instead of creating a new aggregate.
                                    If RowLinks.TryGetValue(sourceRow, link) Then
                                        isLinked = True
                                    End If
                                    Dim aggregate As Long
                                    If Not isLinked Then
                                        aggregate = IfcEngine.sdaiCreateAggrBN(instance, identity.Name)
                                    Else
                                        aggregate = link.Index
                                    End If
                                    For Each item As ReferenceValue In references
                                        ' Items without a handle are skipped, e.g. a list of A and
                                        ' X where only A was exported yields an aggregate of one
                                        ' member.
                                        If _instanceIds.ContainsKey(item.RowKey.Value) Then
                                            If isLinked Then
                                                ' In a linked row, the item equal to
                                                ' link.Row.Reference is left out, e.g. references A,
                                                ' B, C with handles and link.Row.Reference = B
                                                ' append only A and C.
                                                If Not item = link.Row.Reference Then
                                                    IfcEngine.sdaiAppend(aggregate, IfcEngine.sdaiINSTANCE, _instanceIds(item.RowKey.Value))
                                                End If
                                            Else
                                                IfcEngine.sdaiAppend(aggregate, IfcEngine.sdaiINSTANCE, _instanceIds(item.RowKey.Value))
                                            End If
                                        End If
                                    Next
                                Else
                                    ' When no target has a handle, an unlinked row whose column is
                                    ' valid still gets an empty aggregate, so the attribute exists
                                    ' with no members.
                                    If IsColumnValidForRow(column, sourceRow) AndAlso Not RowLinks.ContainsKey(sourceRow) Then
                                        IfcEngine.sdaiCreateAggrBN(instance, identity.Name)
                                    End If
                                End If
                            End If
                        End If
                    Else
                        If IsColumnValidForRow(column, sourceRow) AndAlso column.AggregationType = AggregationType.List AndAlso Not RowLinks.ContainsKey(sourceRow) Then
                            IfcEngine.sdaiCreateAggrBN(instance, identity.Name)
                        End If
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Follows the reference or references in the column and exports their target rows.
        ''' In-scope targets go to ProcessRowEntry when CanExportView(rowView, False) is False, and
        ''' other targets are looked up in the model and sent to ExportRow after the table checks. A
        ''' cell without a reference value exits at once.
        ''' </summary>
        Friend Sub SyncReferenceRows(instance As Long, sourceRow As Row, column As ColumnBase)
            Dim tableRow As Row
            Dim references As ReferenceValueList
            Dim rowView As RowView
            Dim reference As ReferenceValue
            rowView = Nothing
            tableRow = Nothing
            reference = Nothing
            references = Nothing
            If column.AggregationType = AggregationType.Single Then
                If Not sourceRow.Helper.TryGetReferenceValue(column, reference) Then
                    Exit Sub
                End If
                If _modelView.TryGetInScopeRow(reference, rowView) Then
                    If Not CanExportView(rowView, False) Then
                        ProcessRowEntry(instance, rowView)
                    End If
                Else
                    If _model.Helper.TryGetTableRow(reference, tableRow) Then
                        If Not IsTableClassified(tableRow.Table) OrElse Not IsTableExcluded(tableRow.Table) Then
                            ExportRow(instance, tableRow)
                        End If
                    End If
                End If
            ElseIf column.AggregationType = AggregationType.List Then
                If sourceRow.Helper.TryGetReferenceValueList(column, references) Then
                    For Each item As ReferenceValue In references
                        If _modelView.TryGetInScopeRow(item, rowView) Then
                            ' For list references, view rows whose table has a classification key
                            ' are processed only when HasPsetFlag is set, and CanExportView is not
                            ' consulted for them.
                            If HasClassificationKey(rowView.Table.ModelTable) Then
                                If HasPsetFlag Then
                                    ProcessRowEntry(instance, rowView)
                                End If
                            Else
                                If Not CanExportView(rowView, False) Then
                                    ProcessRowEntry(instance, rowView)
                                End If
                            End If
                        Else
                            If _model.Helper.TryGetTableRow(item, tableRow) Then
                                If Not IsTableClassified(tableRow.Table) OrElse Not IsTableExcluded(tableRow.Table) Then
                                    ' Rows of PropertyTable must also pass HasExportableCells,
                                    ' while rows of other tables skip that check; the
                                    ' single-reference branch above never calls it.
                                    If tableRow.Table Is PropertyTable Then
                                        If HasExportableCells(tableRow) Then
                                            ExportRow(instance, tableRow)
                                        End If
                                    Else
                                        ExportRow(instance, tableRow)
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Tables not classified with ZoneClassKey always count as exportable; the row is passed
        ''' ByRef but never reassigned.
        ''' </summary>
        Friend Function HasExportableCells(ByRef sourceRow As Row) As Boolean
            If Not sourceRow.Table.Classifications.Contains(ZoneClassKey) Then
                Return True
            End If
            ' For tables with a classification key, only the value cell is checked, only when
            ' HasPsetFlag is set, and nothing is cached.
            If HasClassificationKey(sourceRow.Table) Then
                If HasPsetFlag Then
                    Dim valueColumn As ColumnBase
                    valueColumn = sourceRow.Table.Columns(PropertyValues(GetRowSourceKey(sourceRow)))
                    Dim cell As Cell = sourceRow.Cells(valueColumn.Key)
                    If IsCellInScope(cell) Then
                        Return True
                    End If
                End If
                Return False
            End If
            ' Otherwise the value and unit columns are resolved by the row's source key through
            ' PropertyValues and PropertyUnits, and both cells must be in scope.
            Dim valueColumnBase As ColumnBase = sourceRow.Table.Columns(PropertyValues(GetRowSourceKey(sourceRow)))
            Dim unitColumn As ColumnBase = sourceRow.Table.Columns(PropertyUnits(GetRowSourceKey(sourceRow)))
            Dim valueCell As Cell = Nothing
            Dim unitCell As Cell = Nothing
            Dim cells As Dictionary(Of ColumnKey, Cell) = Nothing
            ' CellsByRow caches cells per row by column key; a later call for the same row adds
            ' only the keys it lacks, so a row met with another column pair gains entries instead
            ' of failing on duplicates.
            If Not CellsByRow.TryGetValue(sourceRow, cells) Then
                cells = New Dictionary(Of ColumnKey, Cell)
                valueCell = sourceRow.Cells(valueColumnBase.Key)
                cells.Add(valueColumnBase.Key, valueCell)
                unitCell = sourceRow.Cells(unitColumn.Key)
                cells.Add(unitColumn.Key, unitCell)
                CellsByRow.Add(sourceRow, cells)
            Else
                If cells.TryGetValue(valueColumnBase.Key, valueCell) = False Then
                    valueCell = sourceRow.Cells(valueColumnBase.Key)
                    cells.Add(valueColumnBase.Key, valueCell)
                End If
                If cells.TryGetValue(unitColumn.Key, unitCell) = False Then
                    unitCell = sourceRow.Cells(unitColumn.Key)
                    cells.Add(unitColumn.Key, unitCell)
                End If
            End If
            ' A cell read as Nothing, whether fresh or from the cache, makes the row not
            ' exportable instead of passing Nothing to IsCellInScope.
            If valueCell Is Nothing OrElse unitCell Is Nothing Then
                Return False
            End If
            If IsCellInScope(valueCell) AndAlso IsCellInScope(unitCell) Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Looks up the flat identity for the current IFC version; on failure result is left as
        ''' passed in, so callers start it at Nothing.
        ''' </summary>
        Friend Function TryGetColumnIdentity(column As ColumnBase, ByRef result As IdentityBase) As Boolean
            Dim identity As IdentityBase
            identity = Identities.GetFlatIdentity(column, _ifcVersion)
            If Not identity Is Nothing Then
                result = identity
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Version-independent counterpart of TryGetColumnIdentity, with the same contract.
        ''' </summary>
        Friend Function TryGetFlatIdentity(column As ColumnBase, ByRef result As IdentityBase) As Boolean
            Dim identity As IdentityBase
            identity = Identities.GetFlatIdentity(column)
            If Not identity Is Nothing Then
                result = identity
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Resolves the identity through the view's ModelColumn for the current IFC version.
        ''' </summary>
        Friend Function TryGetViewIdentity(column As ColumnView, ByRef result As IdentityBase) As Boolean
            Dim identity As IdentityBase
            identity = Identities.GetFlatIdentity(column.ModelColumn, _ifcVersion)
            If Not identity Is Nothing Then
                result = identity
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Resolves the identity through the view's ModelColumn without a version.
        ''' </summary>
        Friend Function TryGetViewColumnIdentity(column As ColumnView, ByRef result As IdentityBase) As Boolean
            Dim identity As IdentityBase
            identity = Identities.GetFlatIdentity(column.ModelColumn)
            If Not identity Is Nothing Then
                result = identity
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' When the versioned identity carries the checked metadata entry and its kind matches, the
        ''' result comes from ApplyMetadataAttribute. Otherwise the version-independent identity
        ''' decides: none gives False, one without the value-type entry gives True, and one with it
        ''' gives True only for the twelve listed value types.
        ''' </summary>
        Friend Function ProcessAttribute(instance As Long, owner As Long, sourceRow As Row, column As ColumnBase) As Boolean
            Dim identity As IdentityBase = Nothing
            If TryGetColumnIdentity(column, identity) AndAlso identity.Metadata.Contains(StringLookup.StringTable.GetString(12170)) Then
                Dim kind As String = identity.Metadata(StringLookup.StringTable.GetString(12186)).Value
                If kind = StringLookup.StringTable.GetString(12202) Then
                    Return ApplyMetadataAttribute(instance, owner, sourceRow, column, identity)
                End If
            End If
            ' The identity variable may still hold the versioned identity, but this call returns
            ' False when it finds none, so the stale value is never read.
            If Not TryGetFlatIdentity(column, identity) Then
                Return False
            End If
            If Not identity.Metadata.Contains(StringLookup.StringTable.GetString(12218)) Then
                Return True
            End If
            Dim valueType As String = CStr(identity.Metadata(StringLookup.StringTable.GetString(12234)).Value)
            If valueType = StringLookup.StringTable.GetString(12250) OrElse valueType = StringLookup.StringTable.GetString(12284) OrElse valueType = StringLookup.StringTable.GetString(12310) OrElse valueType = StringLookup.StringTable.GetString(12360) OrElse valueType = StringLookup.StringTable.GetString(12380) OrElse valueType = StringLookup.StringTable.GetString(12414) OrElse valueType = StringLookup.StringTable.GetString(12432) OrElse valueType = StringLookup.StringTable.GetString(12458) OrElse valueType = StringLookup.StringTable.GetString(12478) OrElse valueType = StringLookup.StringTable.GetString(12490) OrElse valueType = StringLookup.StringTable.GetString(12508) OrElse valueType = StringLookup.StringTable.GetString(12526) Then
                Return True
            End If
            Return False
        End Function
    End Class
End Namespace
