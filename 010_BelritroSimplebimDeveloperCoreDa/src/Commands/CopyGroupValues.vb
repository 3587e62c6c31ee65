' Copies into a target column a value taken from the group each row belongs to under a reference
' classification: either the group's name or one of its group properties, optionally reduced by
' regular expressions. The constructors hand the target table, rows, column and copy options to
' CopyValuesBase and keep the group lookup settings here. Execute gathers the candidate groups,
' finds a matching group for each row, and writes a value only when the column's type and
' aggregation type accept it. Each overwritten or cleared cell's previous value is collected so
' that SetCellValues undo commands can be registered after the loop.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports SPC = Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues

Namespace Commands

    Partial Public NotInheritable Class CopyGroupValues
        Inherits CopyValuesBase

#Region " CONSTRUCTORS "

        ''' <summary>
        ''' Copy the name or a property value of the row group on which a row belongs to into the cell of the row
        ''' </summary>
        Public Sub New(toTable As Table,
                       propertyIdentityFrom As IdentityBase,
                       columnIdentityTo As IdentityBase,
                       refGroupClassification As ClassificationBase,
                       refGroupParentClassification As ClassificationBase,
                       refGroupParentName As String,
                       copyEmptyValues As Boolean,
                       overwriteNonEmptyValues As Boolean,
                       regularExpressions As List(Of String))
            ' Unlike the other two overloads, no explicit row set is passed in, so which rows are
            ' processed is left to CopyValuesBase.
            MyBase.New(toTable, columnIdentityTo, copyEmptyValues, overwriteNonEmptyValues, regularExpressions)
            _PropertyIdentityFrom = propertyIdentityFrom
            _RefGroupClassification = refGroupClassification
            _RefGroupParentClassification = refGroupParentClassification
            _RefGroupParentName = refGroupParentName
        End Sub

        Public Sub New(toTable As Table,
                       toRows As IEnumerable(Of Row),
                       propertyIdentityFrom As IdentityBase,
                       toColumnIdentity As IdentityBase,
                       refGroupClassification As ClassificationBase,
                       refGroupParentClassification As ClassificationBase,
                       refGroupParentName As String,
                       copyEmptyValues As Boolean,
                       overwriteNonEmptyValues As Boolean,
                       regularExpression As String)
            ' Same as the list overload below, except that a single regular expression string is
            ' passed to the base class.
            MyBase.New(toTable, toRows, toColumnIdentity, copyEmptyValues, overwriteNonEmptyValues, regularExpression)
            _PropertyIdentityFrom = propertyIdentityFrom
            _RefGroupClassification = refGroupClassification
            _RefGroupParentClassification = refGroupParentClassification
            _RefGroupParentName = refGroupParentName
        End Sub

        Public Sub New(toTable As Table,
                       toRows As IEnumerable(Of Row),
                       propertyIdentityFrom As IdentityBase,
                       toColumnIdentity As IdentityBase,
                       refGroupClassification As ClassificationBase,
                       refGroupParentClassification As ClassificationBase,
                       refGroupParentName As String,
                       copyEmptyValues As Boolean,
                       overwriteNonEmptyValues As Boolean,
                       regularExpressions As List(Of String))
            MyBase.New(toTable, toRows, toColumnIdentity, copyEmptyValues, overwriteNonEmptyValues, regularExpressions)
            _PropertyIdentityFrom = propertyIdentityFrom
            _RefGroupClassification = refGroupClassification
            _RefGroupParentClassification = refGroupParentClassification
            _RefGroupParentName = refGroupParentName
        End Sub

#End Region

#Region " PROPERTIES "

        ''' <summary>
        ''' When this is Nothing, Execute copies the group's name as a string value instead of
        ''' reading a group property.
        ''' </summary>
        Public ReadOnly Property PropertyIdentityFrom As IdentityBase
            Get
                Return _PropertyIdentityFrom
            End Get
        End Property
        Private ReadOnly _PropertyIdentityFrom As IdentityBase

        Public ReadOnly Property RefGroupClassification As ClassificationBase
            Get
                Return _RefGroupClassification
            End Get
        End Property
        Private ReadOnly _RefGroupClassification As ClassificationBase

        Public ReadOnly Property RefGroupParentClassification As ClassificationBase
            Get
                Return _RefGroupParentClassification
            End Get
        End Property
        Private ReadOnly _RefGroupParentClassification As ClassificationBase

        ''' <summary>
        ''' When null or empty, Execute uses every group of RefGroupClassification plus their
        ''' descendants; otherwise it uses only the descendants of the groups found by
        ''' RefGroupParentClassification and this name.
        ''' </summary>
        Public ReadOnly Property RefGroupParentName As String
            Get
                Return _RefGroupParentName
            End Get
        End Property
        Private ReadOnly _RefGroupParentName As String

#End Region

#Region " FUNCTIONS "

        ''' <summary>
        ''' Returns True on every path. If no candidate group is found, it returns before
        ''' PrepareExecute and CreateUndo, so nothing is changed and no undo is created.
        ''' </summary>
        Friend Function Execute(rowTracker As RowTracker) As Boolean
            Dim matchValue As String
            Dim classificationRowGroups As DataModel.RowGroupReadOnlyCollection
            Dim filteredRowGroups As DataModel.RowGroupCollection
            Dim matchedValueToRows As Dictionary(Of CellValueBase, Query.RowCollection)
            Dim notMatchedRows As Query.RowCollection
            Dim setValuesCommand As SetCellValues

            ' Created only when needed, so no undo command for previously empty cells is added
            ' unless such a cell was actually filled.
            notMatchedRows = Nothing
            filteredRowGroups = New DataModel.RowGroupCollection

            ' Collect the groups of the reference classification
            If String.IsNullOrEmpty(RefGroupParentName) Then
                ' The classification's own groups are merged here because they are candidates too;
                ' in the named-parent branch the parent groups themselves are not merged.
                classificationRowGroups = Model.Groups.GetGroupsByClassification(RefGroupClassification, True)
                filteredRowGroups.Merge(classificationRowGroups)
            Else
                ' Only the ChildGroupsRecursive of these groups, added in the loop below, become
                ' candidates.
                classificationRowGroups = Model.Groups.GetGroupsByClassificationAndName(RefGroupParentClassification, RefGroupParentName)
            End If

            For Each classificationGroup As RowGroupBase In classificationRowGroups
                filteredRowGroups.Merge(classificationGroup.ChildGroupsRecursive)
            Next

            ' No candidate groups means no row can match.
            If filteredRowGroups.Count <= 0 Then Return True

            ' This must run before ActualRows is read and before CreateUndo further down.
            PrepareExecute(rowTracker)

            matchedValueToRows = New Dictionary(Of CellValueBase, Query.RowCollection)

            For Each Row As Row In ActualRows

                ' Get ancestor group (if exists) on RefProperty level 
                Dim row_refRowGroup As RowGroupBase = Nothing
                ' The first candidate group that holds the row locally and yields a match wins, so
                ' the order of filteredRowGroups decides ties. A group whose classification is
                ' RefGroupClassification or a descendant of it is used itself; otherwise
                ' TryGetAncestorGroup may supply an ancestor of that classification. If neither
                ' applies, the scan continues with the next group.
                For Each Group As RowGroupBase In filteredRowGroups
                    If Group.HasLocalRows AndAlso Group.LocalRows.Contains(Row) Then
                        If Group.HasClassification AndAlso (Group.Classification Is RefGroupClassification OrElse Group.Classification.IsDescendantOf(RefGroupClassification)) Then
                            row_refRowGroup = Group
                            Exit For
                        ElseIf Group.TryGetAncestorGroup(RefGroupClassification, row_refRowGroup) Then
                            Exit For
                        End If
                    End If
                Next

                ' Any match ?
                If row_refRowGroup Is Nothing Then Continue For

                ' get the the actual cell value from ToColumn
                Dim RowCellTo As DataModel.Cell = Row.Cells(ColumnTo.Key)
                ' An empty target cell is treated the same as a missing value (Nothing), which is
                ' what lets the overwrite check below accept it.
                Dim targetCellValueBase As CellValueBase
                If RowCellTo.HasNonEmptyValue = True Then
                    targetCellValueBase = RowCellTo.Value
                Else
                    targetCellValueBase = Nothing
                End If

                ' If we chose to overwrite non-empty values, or if the cell is empty:
                If OverwriteNonEmptyValues = True OrElse targetCellValueBase Is Nothing Then

                    ' try to get the source cell value base from its property 
                    Dim sourceCellValueBase As CellValueBase = Nothing

                    ' With no source property the group name is always copied as a string, so it
                    ' can only be written to a column whose type and aggregation type match a
                    ' string value.
                    If PropertyIdentityFrom Is Nothing Then
                        sourceCellValueBase = New SPC.StringValue(row_refRowGroup.Name)
                    Else
                        ' A group lacking the property leaves the source as Nothing, which is
                        ' handled as an empty value further down.
                        Dim sourceProp As RowGroupProperty = row_refRowGroup.GroupProperties(PropertyIdentityFrom)
                        If sourceProp IsNot Nothing Then
                            sourceCellValueBase = sourceProp.Value
                        End If
                    End If

                    ' Apply RegExp
                    If sourceCellValueBase IsNot Nothing AndAlso HasRegularExpressions = True AndAlso TypeOf sourceCellValueBase Is SPC.StringValue Then

                        ' The original string is dropped and replaced by the first pattern whose
                        ' match value is not Nothing. For patterns A then B, if A gives Nothing
                        ' and B gives x, the value becomes x; if no pattern gives a value, the
                        ' source becomes Nothing. Non-string values skip this step unchanged.
                        Dim originalString As String = DirectCast(sourceCellValueBase, SPC.StringValue).Value
                        sourceCellValueBase = Nothing
                        For Each regExpString As String In RegularExpressions
                            matchValue = Engine.GetMatchValue(System.Text.RegularExpressions.Regex.Match(originalString, regExpString))
                            If matchValue IsNot Nothing Then
                                sourceCellValueBase = New SPC.StringValue(matchValue)
                                Exit For
                            End If
                        Next

                    End If

                    If sourceCellValueBase Is Nothing Then

                        ' An empty source clears the cell only when it held a value and
                        ' CopyEmptyValues is set; an already empty cell is left alone and nothing
                        ' is recorded.
                        If targetCellValueBase IsNot Nothing AndAlso CopyEmptyValues = True Then
                            Row.Cells.Remove(ColumnTo.Key)
                            If matchedValueToRows.ContainsKey(targetCellValueBase) = False Then
                                ' put the row in the dictionary for container rows with the value
                                matchedValueToRows.Add(targetCellValueBase, New Query.RowCollection)
                            End If
                            ' The removed value is recorded so that undo can put it back on this
                            ' row.
                            matchedValueToRows(targetCellValueBase).Add(Row)
                        End If

                    Else

                        ' Can we set the value ?
                        If ColumnTo.ColumnType = sourceCellValueBase.DataType AndAlso ColumnTo.AggregationType = sourceCellValueBase.AggregationType Then
                            ' Set the value 
                            Row.Cells.Add(ColumnTo.Key, sourceCellValueBase)
                            ' Register the old value
                            If targetCellValueBase Is Nothing Then
                                ' Rows that were empty before are kept apart from those with an
                                ' old value, because undo must set them back to Nothing.
                                If notMatchedRows Is Nothing Then notMatchedRows = New Query.RowCollection
                                ' put the row in the collection for not matched rows
                                notMatchedRows.Add(Row)
                            Else
                                ' Rows are grouped by their old value, so rows whose old values
                                ' are the same key share a single undo command.
                                If matchedValueToRows.ContainsKey(targetCellValueBase) = False Then
                                    ' put the row in the dictionary for container rows with the value
                                    matchedValueToRows.Add(targetCellValueBase, New Query.RowCollection)
                                End If
                                matchedValueToRows(targetCellValueBase).Add(Row)
                            End If
                        End If

                    End If

                End If

            Next

            ' Undo commands are added only after CreateUndo, and only once every row has been
            ' processed.
            CreateUndo()

            ' Register the old values for undo
            For Each valueToRows As KeyValuePair(Of CellValueBase, Query.RowCollection) In matchedValueToRows
                ' One SetCellValues per distinct old value, built from that value and the rows
                ' that held it.
                setValuesCommand = New SetCellValues(ColumnTo, valueToRows.Value, valueToRows.Key)
                AddUndoCommand(setValuesCommand)
            Next

            If notMatchedRows IsNot Nothing Then
                ' Passing Nothing as the value targets the cells that were empty before this
                ' command filled them.
                setValuesCommand = New SetCellValues(ColumnTo, notMatchedRows, Nothing)
                AddUndoCommand(setValuesCommand)
            End If

            Return True

        End Function

#End Region

    End Class

End Namespace
