' Turns an autogroup template that has one part into concrete group definitions, one for each
' distinct combination of values found in the listed columns, and also moves existing row groups
' into a group category. AutogroupModelByPropertyValues resolves the tables and columns into a
' table-to-columns map. DoAutogroup collects the values of the first column. DoNextAutogroup then
' recurses through each later column, using only the rows of the parent value. Each value becomes
' an AutoGroup node whose part is built by CellValueToTemplatePart, and the leaves of the
' resulting trees are flattened into templates whose parts run root first.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Units

Partial Public Class TemplateEngine

#Region "Model View Merge Methods"

    ''' <summary>
    ''' Returns True only when at least one group received a new classification. Groups that cannot
    ''' be found or already carry this category are skipped silently, while an unknown category is
    ''' reported and ends the method with False.
    ''' </summary>
    Private Function AssignGroupToGroupCategory(e As TemplateItem.AssignGroupToGroupCategory, unitSystem As Dictionary(Of UnitType, UnitDefinitionBase), modelView As ModelView) As Boolean

        Dim check = False

        Dim groupCategory As ClassificationBase = Nothing
        If TryGetClassificationInCube(e.GroupCategoryKeyOrName, modelView.Cube, groupCategory) = False Then
            ReportAppError($"Cannot assign groups to group category, because category cannot be found: {e.GroupCategoryKeyOrName}", e)
            Return False
        End If

        For Each groupName As String In e.GroupNames

            Dim rowGroup As RowGroupBase = Nothing
            Dim isAutogroup As Boolean = False

            If TryGetGroupInScope(groupName, False, unitSystem, modelView, rowGroup, isAutogroup) = False Then Continue For

            ' check if the classification is already set
            If rowGroup.HasClassification AndAlso rowGroup.Classification Is groupCategory Then Continue For

            ' assign the new classification to the row group
            rowGroup.Classification = groupCategory
            check = True

            ' detach the parent group unless it has the same classification
            If rowGroup.HasParentGroup = True Then
                ' A parent group is kept only when it carries the same classification object,
                ' compared by reference. A parent with no classification or a different one is
                ' detached, so a reclassified group never stays under a parent of another
                ' category.
                If rowGroup.ParentGroup.HasClassification = False Then
                    rowGroup.ParentGroup = Nothing
                Else
                    If rowGroup.ParentGroup.Classification IsNot rowGroup.Classification Then
                        rowGroup.ParentGroup = Nothing
                    End If
                End If
            End If

        Next

        Return check

    End Function

    ''' <summary>
    ''' Returns the templates to apply in place of e. A non-auto template passes through unchanged,
    ''' an autogroup template with other than exactly one part yields an empty list, and otherwise
    ''' the result is the generated templates.
    ''' </summary>
    Private Function AutogroupModelByPropertyValues(e As TemplateItem.DefineGroupBasedOnPropertyValues, modelView As ModelView) As List(Of TemplateItem.DefineGroupBasedOnPropertyValues)

        Dim templates As New List(Of TemplateItem.DefineGroupBasedOnPropertyValues)

        If e.IsAutoGroup = True Then

            If e.Parts.Count <> 1 Then
                Return templates
            End If

            Dim part As TemplateItem.DefineGroupBasedOnPropertyValuesPart = e.Parts.First

            ' Maps each resolved table to its columns in the same order as ColumnKeysOrNames. An
            ' unresolved column is stored as Nothing so that position i in every list still
            ' matches column name i, which DoNextAutogroup relies on when it reads
            ' columnTable.Value(index).
            Dim dictTable As New Dictionary(Of TableView, List(Of ColumnView))
            For Each tableKeyOrName In part.TableKeysOrNames

                Dim table As TableView = Nothing
                If TryFindObjectClassIdentity(tableKeyOrName, part, modelView, True, table) = False Then Continue For

                ' Two keys that resolve to the same TableView are added once, because
                ' Dictionary.Add rejects duplicate keys.
                If dictTable.ContainsKey(table) Then Continue For
                dictTable.Add(table, New List(Of ColumnView))
                For Each columnKeyOrName As String In part.ColumnKeysOrNames
                    Dim column As ColumnView = Nothing
                    If TryGetIdentity(columnKeyOrName, table, column) Then
                        dictTable(table).Add(column)
                    Else
                        dictTable(table).Add(Nothing)
                    End If
                Next

            Next
            ' Tables that cannot be resolved are left out of the map, but the full
            ' TableKeysOrNames list is still passed on as the default table list for every value.
            DoAutogroup(dictTable, part.TableKeysOrNames, part.ColumnKeysOrNames, e.IsRuleBased, e.IsTemporaryGroup, e.ParentGroup, e.GroupCategory, part.FindCaseSensitiveResolved, modelView, e, templates)

        Else

            templates.Add(e)

        End If

        Return templates

    End Function

    ''' <summary>
    ''' Groups rows by the distinct values of the first column across all mapped tables, builds a
    ''' tree of AutoGroup nodes by recursing through the later columns, and appends one template per
    ''' leaf to templateGroups.
    ''' </summary>
    Private Sub DoAutogroup(columns As Dictionary(Of TableView, List(Of ColumnView)), tableNames As List(Of String), columnNames As List(Of String), isRuleBased As Boolean, isTemporaryGroup As Boolean, parentGroup As String, groupCategory As String, isCaseSensitive As Boolean, modelView As ModelView, template As TemplateItem.TemplateItemBase, templateGroups As List(Of TemplateItem.DefineGroupBasedOnPropertyValues))

        ' columnType is taken from the first non-Nothing column met and is then used to format
        ' every value, including values from other tables. dateValue is never assigned here, so
        ' CellValueToTemplatePart always receives Nothing for it.
        Dim columnType As Columns.ColumnType? = Nothing
        Dim dateValue As DateTime? = Nothing

        Dim currentTableNames As New List(Of String)(tableNames)

        Dim cellValues As Dictionary(Of String, CellValueBase)
        Dim rowViews As Dictionary(Of String, RowViewCollection)
        Dim tableViews As Dictionary(Of String, HashSet(Of String))

        ' When matching is not case-sensitive, all three dictionaries use a case-insensitive
        ' comparer. Values such as "Wall" and "WALL" from different tables therefore share one
        ' entry, and their rows are merged.
        If isCaseSensitive = True Then
            cellValues = New Dictionary(Of String, CellValueBase)
            rowViews = New Dictionary(Of String, RowViewCollection)
            tableViews = New Dictionary(Of String, HashSet(Of String))
        Else
            cellValues = New Dictionary(Of String, CellValueBase)(StringComparer.CurrentCultureIgnoreCase)
            rowViews = New Dictionary(Of String, RowViewCollection)(StringComparer.CurrentCultureIgnoreCase)
            tableViews = New Dictionary(Of String, HashSet(Of String))(StringComparer.CurrentCultureIgnoreCase)
        End If

        Dim columnName As String = columnNames.First

        For Each columnTable As KeyValuePair(Of TableView, List(Of ColumnView)) In columns

            Dim tableView As TableView = columnTable.Key
            Dim column As ColumnView = columnTable.Value.First

            If column Is Nothing Then Continue For

            If columnType Is Nothing Then
                columnType = column.ColumnType
            End If

            Dim index As ColumnViewIndexBase = column.GetIndex(False)

            ' Empty cells are collected under the String.Empty key with a Nothing cell value,
            ' which CellValueToTemplatePart turns back into an empty value text.
            If index.HasEmptyFilteredInValue = True Then
                If cellValues.ContainsKey(String.Empty) = False Then
                    cellValues.Add(String.Empty, Nothing)
                    rowViews.Add(String.Empty, index.GetEmptyValueFilteredInRows())
                    tableViews.Add(String.Empty, New HashSet(Of String))
                Else
                    rowViews(String.Empty).Merge(index.GetEmptyValueFilteredInRows())
                End If
                If tableViews(String.Empty).Contains(tableView.Name) = False Then tableViews(String.Empty).Add(tableView.Name)
            End If

            ' String columns in case-insensitive mode use the index's case-insensitive value and
            ' row lookups. The Continue For skips the generic loop below so the same values are
            ' not collected a second time.
            If column.ColumnType = DataModel.Columns.ColumnType.String AndAlso isCaseSensitive = False Then
                For Each columnValue As CellValueBase In DirectCast(index, ColumnViewStringIndex).GetFilteredInCellValuesCaseInsensitive()
                    If cellValues.ContainsKey(columnValue.ToString()) = False Then
                        cellValues.Add(columnValue.ToString(), columnValue)
                        rowViews.Add(columnValue.ToString(), DirectCast(index, ColumnViewStringIndex).GetFilteredInRowsForCellValueCaseInsensitive(columnValue))
                        tableViews.Add(columnValue.ToString(), New HashSet(Of String))
                    Else
                        rowViews(columnValue.ToString()).Merge(DirectCast(index, ColumnViewStringIndex).GetFilteredInRowsForCellValueCaseInsensitive(columnValue))
                    End If
                    If tableViews(columnValue.ToString()).Contains(tableView.Name) = False Then tableViews(columnValue.ToString()).Add(tableView.Name)
                Next
                Continue For
            End If

            For Each columnValue As CellValueBase In index.GetFilteredInCellValues
                If cellValues.ContainsKey(columnValue.ToString()) = False Then
                    cellValues.Add(columnValue.ToString(), columnValue)
                    rowViews.Add(columnValue.ToString(), index.GetFilteredInRowsForCellValue(columnValue))
                    tableViews.Add(columnValue.ToString(), New HashSet(Of String))
                Else
                    rowViews(columnValue.ToString()).Merge(index.GetFilteredInRowsForCellValue(columnValue))
                End If
                If tableViews(columnValue.ToString()).Contains(tableView.Name) = False Then tableViews(columnValue.ToString()).Add(tableView.Name)
            Next

        Next

        Dim autoGroups As New List(Of AutoGroup)

        For Each cellValue As KeyValuePair(Of String, CellValueBase) In cellValues

            ' A value found in fewer tables than were listed gets only the names of the tables
            ' that hold it. For example, with tables Walls and Slabs, a value present only in
            ' Walls lists just Walls, while a value in both gets a copy of the original list.
            ' Resolved names are compared by count with the listed keys or names, so if one listed
            ' table was not resolved, every value gets resolved names.
            If tableViews(cellValue.Key).Count <> currentTableNames.Count Then
                tableNames = tableViews(cellValue.Key).ToList()
            Else
                tableNames = New List(Of String)(currentTableNames)
            End If

            Dim part As TemplateItem.DefineGroupBasedOnPropertyValuesPart = CellValueToTemplatePart(columnType.Value, tableNames, columnName, cellValue.Value, dateValue, isCaseSensitive)
            Dim autoGroup As New AutoGroup(cellValue.Key, part)
            autoGroups.Add(autoGroup)

            ' With a single column, each value is already a leaf. Otherwise the value's rows,
            ' merged from all tables, are handed down so the next column is split only within
            ' them.
            If columnNames.Count = 1 Then Continue For
            DoNextAutogroup(autoGroup, columns, tableNames, columnNames, 1, rowViews(cellValue.Key), isCaseSensitive)

        Next

        ' Templates are emitted root by root and, within each root, leaf by leaf in depth-first
        ' order. Each one copies the rule-based, temporary, parent group and category settings of
        ' the original template.
        For Each autoGroup As AutoGroup In autoGroups
            Dim leafGroups As New List(Of AutoGroup)
            autoGroup.GetLeafs(leafGroups)
            For Each leafGroup In leafGroups
                Dim templateGroup As New TemplateItem.DefineGroupBasedOnPropertyValues(leafGroup.GroupName, isRuleBased, isTemporaryGroup, parentGroup, groupCategory)
                For Each partUpdate As TemplateItem.DefineGroupBasedOnPropertyValuesPart In leafGroup.GetParts()
                    templateGroup.Parts.Add(partUpdate)
                Next
                ' All parts of a leaf template are narrowed to the shortest table list among them,
                ' with the first one winning a tie. For example, parts listing two tables and then
                ' one table both end up with the one-table list, and afterwards all parts share
                ' that same list instance.
                Dim shortestTableNames As List(Of String) = Nothing
                For Each p As TemplateItem.DefineGroupBasedOnPropertyValuesPart In templateGroup.Parts
                    If shortestTableNames Is Nothing Then shortestTableNames = p.TableKeysOrNames : Continue For
                    If shortestTableNames.Count > p.TableKeysOrNames.Count Then shortestTableNames = p.TableKeysOrNames
                Next
                For Each p As TemplateItem.DefineGroupBasedOnPropertyValuesPart In templateGroup.Parts
                    p.TableKeysOrNames = shortestTableNames
                Next
                templateGroups.Add(templateGroup)
            Next
        Next

    End Sub

    ''' <summary>
    ''' Splits the rows of parentAutoGroup by the values of the column at position index, adds one
    ''' child node per value, and recurses until the last column. tableNames is the parent's
    ''' possibly narrowed table list, so a child narrows further only relative to its parent.
    ''' </summary>
    Private Sub DoNextAutogroup(parentAutoGroup As AutoGroup, columns As Dictionary(Of TableView, List(Of ColumnView)), tableNames As List(Of String), columnNames As List(Of String), index As Integer, rowViews As RowViewCollection, isCaseSensitive As Boolean)

        Dim columnType As Columns.ColumnType? = Nothing
        Dim dateValue As DateTime? = Nothing
        Dim currentTableNames As New List(Of String)(tableNames)

        Dim cellValues As Dictionary(Of String, CellValueBase)
        Dim childRowViewCollectionsByCellValue As Dictionary(Of String, RowViewCollection)
        Dim tableViews As Dictionary(Of String, HashSet(Of String))

        If isCaseSensitive = True Then
            cellValues = New Dictionary(Of String, CellValueBase)
            childRowViewCollectionsByCellValue = New Dictionary(Of String, RowViewCollection)
            tableViews = New Dictionary(Of String, HashSet(Of String))
        Else
            cellValues = New Dictionary(Of String, CellValueBase)(StringComparer.CurrentCultureIgnoreCase)
            childRowViewCollectionsByCellValue = New Dictionary(Of String, RowViewCollection)(StringComparer.CurrentCultureIgnoreCase)
            tableViews = New Dictionary(Of String, HashSet(Of String))(StringComparer.CurrentCultureIgnoreCase)
        End If

        Dim columnName As String = columnNames(index)

        For Each columnTable As KeyValuePair(Of TableView, List(Of ColumnView)) In columns

            Dim tableView As TableView = columnTable.Key
            Dim column As ColumnView = columnTable.Value(index)

            If column Is Nothing Then Continue For

            If columnType Is Nothing Then
                columnType = column.ColumnType
            End If

            ' The sub-index is limited to the parent value's rows, which are merged across all
            ' tables. As a result, only values that occur together with the parent value show up
            ' here.
            Dim columnTreeNode As ColumnViewIndexBase = column.GetSubIndex(rowViews)

            If columnTreeNode.HasEmptyFilteredInValue = True Then
                If cellValues.ContainsKey(String.Empty) = False Then
                    cellValues.Add(String.Empty, Nothing)
                    childRowViewCollectionsByCellValue.Add(String.Empty, columnTreeNode.GetEmptyValueFilteredInRows())
                    tableViews.Add(String.Empty, New HashSet(Of String))
                Else
                    childRowViewCollectionsByCellValue(String.Empty).Merge(columnTreeNode.GetEmptyValueFilteredInRows())
                End If
                If tableViews(String.Empty).Contains(tableView.Name) = False Then tableViews(String.Empty).Add(tableView.Name)
            End If

            If column.ColumnType = DataModel.Columns.ColumnType.String AndAlso isCaseSensitive = False Then
                For Each columnValue As CellValueBase In DirectCast(columnTreeNode, ColumnViewStringIndex).GetFilteredInCellValuesCaseInsensitive()
                    If cellValues.ContainsKey(columnValue.ToString()) = False Then
                        cellValues.Add(columnValue.ToString(), columnValue)
                        childRowViewCollectionsByCellValue.Add(columnValue.ToString(), DirectCast(columnTreeNode, ColumnViewStringIndex).GetFilteredInRowsForCellValueCaseInsensitive(columnValue))
                        tableViews.Add(columnValue.ToString(), New HashSet(Of String))
                    Else
                        childRowViewCollectionsByCellValue(columnValue.ToString()).Merge(DirectCast(columnTreeNode, ColumnViewStringIndex).GetFilteredInRowsForCellValueCaseInsensitive(columnValue))
                    End If
                    If tableViews(columnValue.ToString()).Contains(tableView.Name) = False Then tableViews(columnValue.ToString()).Add(tableView.Name)
                Next
                Continue For
            End If

            For Each columnValue As CellValueBase In columnTreeNode.GetFilteredInCellValues
                If cellValues.ContainsKey(columnValue.ToString()) = False Then
                    cellValues.Add(columnValue.ToString(), columnValue)
                    childRowViewCollectionsByCellValue.Add(columnValue.ToString(), columnTreeNode.GetFilteredInRowsForCellValue(columnValue))
                    tableViews.Add(columnValue.ToString(), New HashSet(Of String))
                Else
                    childRowViewCollectionsByCellValue(columnValue.ToString()).Merge(columnTreeNode.GetFilteredInRowsForCellValue(columnValue))
                End If
                If tableViews(columnValue.ToString()).Contains(tableView.Name) = False Then tableViews(columnValue.ToString()).Add(tableView.Name)
            Next

        Next

        For Each cellValue As KeyValuePair(Of String, CellValueBase) In cellValues

            If tableViews(cellValue.Key).Count <> currentTableNames.Count Then
                tableNames = tableViews(cellValue.Key).ToList()
            Else
                tableNames = New List(Of String)(currentTableNames)
            End If

            Dim part As TemplateItem.DefineGroupBasedOnPropertyValuesPart = CellValueToTemplatePart(columnType.Value, tableNames, columnName, cellValue.Value, dateValue, isCaseSensitive)
            Dim autoGroup As New AutoGroup(cellValue.Key, part)

            parentAutoGroup.AddChild(autoGroup)

            ' At the last column the node stays a leaf. Otherwise recursion continues with index +
            ' 1 and only the rows that carry this value.
            If index = columnNames.Count - 1 Then Continue For
            DoNextAutogroup(autoGroup, columns, tableNames, columnNames, index + 1, childRowViewCollectionsByCellValue(cellValue.Key), isCaseSensitive)

        Next

    End Sub

    ''' <summary>
    ''' Builds one AND-joined condition that tests columnName against the value, in a form chosen by
    ''' the column type.
    ''' </summary>
    Private Function CellValueToTemplatePart(columnType As Columns.ColumnType, tableNames As List(Of String), columnName As String, cellValue As CellValueBase, dateValue As DateTime?, isCaseSensitive As Boolean) As TemplateItem.DefineGroupBasedOnPropertyValuesPart

        Dim valueText As String

        If cellValue Is Nothing Then
            valueText = String.Empty
        Else
            valueText = cellValue.ToString()
        End If

        If columnType = Columns.ColumnType.String Then
            ' String conditions carry the case-sensitivity flag as "TRUE" or "FALSE", produced by
            ' upper-casing Boolean.ToString.
            Return New TemplateItem.DefineGroupBasedOnPropertyValuesPart(tableNames, columnName, "EQUALS", isCaseSensitive.ToString().ToUpper(), valueText, "AND")
        Else
            If columnType = Columns.ColumnType.Boolean Then
                ' Boolean conditions take only the value text, with no operator.
                Return New TemplateItem.DefineGroupBasedOnPropertyValuesPart(tableNames, columnName, valueText, "AND")
            Else
                ' All other column types use EQUALS with the value text plus the date argument.
                Return New TemplateItem.DefineGroupBasedOnPropertyValuesPart(tableNames, columnName, "EQUALS", valueText, dateValue, "AND")
            End If
        End If

    End Function

#End Region

End Class

''' <summary>
''' One value of one column in an [AUTO] group tree (TemplateEngine.Autogrouping.vb): a child splits its parent by
''' the next column. A leaf gets the names and parts of the whole chain, root first.
''' </summary>
Friend NotInheritable Class AutoGroup
    ''' <summary>
    ''' The single column value this node stands for; it becomes one segment of GroupName.
    ''' </summary>
    Private ReadOnly _name As String
    ''' <summary>
    ''' The condition for this node's own column only; GetParts combines it with the ancestors'
    ''' conditions.
    ''' </summary>
    Private ReadOnly _part As TemplateItem.DefineGroupBasedOnPropertyValuesPart
    ''' <summary>
    ''' Set only by AddChild. Nothing marks a root, which is where the recursion in GroupName and
    ''' GetParts stops.
    ''' </summary>
    Private _parent As AutoGroup
    Private ReadOnly _children As New List(Of AutoGroup)

    Public Sub New(name As String, part As TemplateItem.DefineGroupBasedOnPropertyValuesPart)
        _name = name
        _part = part
    End Sub

    ''' <summary>
    ''' The values of the chain joined by " - ", so leaves under different parents stay apart.
    ''' </summary>
    Public ReadOnly Property GroupName As String
        Get
            ' For example, a root "Concrete" with a child "200" gives "Concrete - 200".
            If _parent Is Nothing Then Return _name
            Return _parent.GroupName & " - " & _name
        End Get
    End Property

    ''' <summary>
    ''' Sets the back link as well as the child list, so the child can later rebuild its name and
    ''' parts through its ancestors.
    ''' </summary>
    Public Sub AddChild(child As AutoGroup)
        child._parent = Me
        _children.Add(child)
    End Sub

    ''' <summary>
    ''' Appends leaves depth-first, in the order the children were added; a node without children is
    ''' its own only leaf.
    ''' </summary>
    Public Sub GetLeafs(leafs As List(Of AutoGroup))
        If _children.Count = 0 Then
            leafs.Add(Me)
        Else
            For Each child In _children
                child.GetLeafs(leafs)
            Next
        End If
    End Sub

    Public Function GetParts() As List(Of TemplateItem.DefineGroupBasedOnPropertyValuesPart)
        ' Each call builds a new list, so callers can add to it without affecting other leaves.
        ' The parts run from the root down to this node, which matches the column order.
        Dim parts = If(_parent Is Nothing, New List(Of TemplateItem.DefineGroupBasedOnPropertyValuesPart), _parent.GetParts())
        parts.Add(_part)
        Return parts
    End Function
End Class
