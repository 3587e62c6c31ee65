' Wraps one rule row of the values table. Each row is keyed by a model view, a scope, a referenced
' column key, a values type and a validation target. The scope is a referenced table key, a
' row-view group guid or a row group category key. Most constructors first scan the table for a
' row with the same scope and keys and reuse it. If none is found they add a row and write those
' identifying cells, then overwrite the rule settings. The shared FindExistingRow overloads run
' the same kind of search without creating anything, ending in HasMatchingColumnAndValueType,
' while the typed properties read cells back with fixed defaults and GetValueRuleAsString renders
' them as text.
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports System.Text

Public Class ValuesRowWrapper

    ''' <summary>
    ''' Marker column keys stored instead of a real column key by the group require/empty
    ''' constructor, so one row can switch between the two states.
    ''' </summary>
    Public Const VALUE_REQUIRE_GROUP As String = "REQUIRE_GROUP"
    Public Const VALUE_MUST_BE_EMPTY As String = "MUST_BE_EMPTY"


    ''' <summary>
    ''' Nothing until a constructor finds or adds a row; every property dereferences it without a
    ''' check.
    ''' </summary>
    Private _row As Row
    ''' <summary>
    ''' Column handles cached by Initalize from the wrapped table; the searches and cell writes
    ''' below use them, so Initalize must run first in every constructor.
    ''' </summary>
    Private _modelViewColumn As DataModel.Columns.StringColumn
    Private _groupGuidColumn As DataModel.Columns.StringColumn
    Private _groupCategoryKeyColumn As DataModel.Columns.StringColumn
    Private _tableKeyColumn As DataModel.Columns.StringColumn
    Private _columnKeyColumn As DataModel.Columns.StringColumn
    Private _valuesTypeColumn As DataModel.Columns.IntegerColumn
    Private _validationTargetColumn As DataModel.Columns.IntegerColumn
    Private _stringOperatorColumn As DataModel.Columns.IntegerColumn
    Private _stringsValuesColumn As DataModel.Columns.StringListColumn
    Private _allowEmptyValuesColumn As DataModel.Columns.BooleanColumn
    Private _caseSensitiveColumn As DataModel.Columns.BooleanColumn
    Private _requireUniqueColumn As DataModel.Columns.BooleanColumn

    ''' <summary>
    ''' Wraps an existing row as is: nothing is searched or written, so the properties reflect the
    ''' row's current cells.
    ''' </summary>
    Friend Sub New(row As Row)
        Initalize(row.Table)
        _row = row
    End Sub


    ''' <summary>
    ''' Find-or-create a table-column rule in the given model view; the target is fixed at
    ''' TableOrDefault, so rows stored with another target are never reused here.
    ''' </summary>
    Friend Sub New(parent As ValuesTableWrapper, tableKey As String, columnKey As String, type As ValuesType, stringOperator As StringOperator, caseSensitive As Boolean, allowEmptyValues As Boolean, items As IEnumerable(Of String), modelView As DataModelView.ModelView)
        Initalize(parent.Table)

        Dim rowTableKey As String = String.Empty
        Dim mvString = modelView.InstanceGuid.ToString()
        Dim rowModelView As String = Nothing
        Dim target As ValidationTarget = ValidationTarget.TableOrDefault

        For Each row As Row In parent.Table.Rows

            ' A row without a model-view cell is not skipped, so view-less rows match any view;
            ' only a row bound to a different view is passed over.
            If row.Helper.TryGetString(_modelViewColumn, rowModelView) AndAlso mvString <> rowModelView Then Continue For
            ' A missing table-key cell counts as an empty key, so an empty tableKey argument can
            ' reuse rows that have no table key.
            If Not row.Helper.TryGetString(_tableKeyColumn.Key, rowTableKey) Then rowTableKey = String.Empty
            If Not tableKey = rowTableKey Then Continue For

            ' Column key, values type and target must all equal the requested ones; a difference
            ' in any of them means a separate rule row.
            If Not HasMatchingColumnAndValueType(row, columnKey, type, target, _columnKeyColumn, _valuesTypeColumn, _validationTargetColumn) Then Continue For
            Me._row = row
            Exit For

        Next

        ' Identifying cells are written only on a newly added row; a reused row already holds
        ' equal values, as the search proved.
        If Me._row Is Nothing Then

            Me._row = parent.Table.Rows.Add()
            ' The model view is stored as the instance GUID text, the same form the search
            ' compares.
            Me._row.Cells.Add(_modelViewColumn.Key, mvString)
            Me._row.Cells.Add(_tableKeyColumn.Key, tableKey)
            Me._row.Cells.Add(_columnKeyColumn.Key, columnKey)
            Me._row.Cells.Add(_valuesTypeColumn.Key, type)
            Me._row.Cells.Add(_validationTargetColumn.Key, target)

        End If

        ' These settings are written whether the row was reused or added, so calling again with
        ' other settings updates the same rule instead of adding one; Nothing items removes the
        ' values cell.
        SetStringValues(items)
        Me._row.Cells.Add(_allowEmptyValuesColumn.Key, allowEmptyValues)
        Me._row.Cells.Add(_stringOperatorColumn.Key, stringOperator)
        Me._row.Cells.Add(_caseSensitiveColumn.Key, caseSensitive)
        ' Dropping the uniqueness cell makes RequireUnique read False, so GetValueRuleAsString
        ' describes the operator and values for this row.
        Me._row.Cells.Remove(_requireUniqueColumn.Key)

    End Sub


    ''' <summary>
    ''' Same find-or-create flow as the table variant, but scoped to a row-view group by its guid
    ''' and with a caller-chosen target.
    ''' </summary>
    Friend Sub New(parent As ValuesTableWrapper, group As DataModelView.RowViewGroup, columnIdentityKey As String, type As ValuesType, stringOperator As StringOperator, caseSensitive As Boolean, allowEmptyValues As Boolean, target As ValidationTarget, items As IEnumerable(Of String))
        Initalize(parent.Table)

        Dim gc As String = Nothing
        Dim mvString = group.ModelView.InstanceGuid.ToString()
        Dim rowModelView As String = Nothing


        For Each row As Row In parent.Table.Rows

            If row.Helper.TryGetString(_modelViewColumn, rowModelView) AndAlso mvString <> rowModelView Then Continue For
            ' Rows without a group guid cell are skipped here; guids are compared in their string
            ' form.
            If Not row.Helper.TryGetString(_groupGuidColumn.Key, gc) Then Continue For
            If Not gc = group.Guid.ToString() Then Continue For
            If Not HasMatchingColumnAndValueType(row, columnIdentityKey, type, target, _columnKeyColumn, _valuesTypeColumn, _validationTargetColumn) Then Continue For

            Me._row = row
            Exit For

        Next

        If Me._row Is Nothing Then

            Me._row = parent.Table.Rows.Add()
            Me._row.Cells.Add(_modelViewColumn.Key, mvString)
            ' Stored as the same guid string that the search above compares.
            Me._row.Cells.Add(_groupGuidColumn.Key, group.Guid.ToString())
            Me._row.Cells.Add(_columnKeyColumn.Key, columnIdentityKey)
            Me._row.Cells.Add(_valuesTypeColumn.Key, type)
            Me._row.Cells.Add(_validationTargetColumn.Key, target)

        End If

        SetStringValues(items)
        Me._row.Cells.Add(_allowEmptyValuesColumn.Key, allowEmptyValues)
        Me._row.Cells.Add(_stringOperatorColumn.Key, stringOperator)
        Me._row.Cells.Add(_caseSensitiveColumn.Key, caseSensitive)
        Me._row.Cells.Remove(_requireUniqueColumn.Key)

    End Sub


    ''' <summary>
    ''' Group-level rule that requires the group to be filled in (require = True) or to stay empty
    ''' (require = False).
    ''' </summary>
    ''' <summary>
    ''' Table-column rule without string operator and values.
    ''' </summary>
    Friend Sub New(parent As ValuesTableWrapper, tableKey As String, columnKey As String, type As ValuesType, caseSensitive As Boolean, allowEmptyValues As Boolean, modelView As DataModelView.ModelView)
        ' Passes StringOperator.None and Nothing items, so the values cell is removed and
        ' GetValueRuleAsString returns an empty string for this row, because None has no case in
        ' its Select.
        Me.New(parent, tableKey, columnKey, type, StringOperator.None, caseSensitive, allowEmptyValues, Nothing, modelView)
    End Sub

    ''' <summary>
    ''' Group-column rule without string operator and values.
    ''' </summary>
    Friend Sub New(parent As ValuesTableWrapper, group As DataModelView.RowViewGroup, columnIdentityKey As String, type As ValuesType, caseSensitive As Boolean, allowEmptyValues As Boolean, target As ValidationTarget)
        ' Passes StringOperator.None and Nothing items; the values cell is removed on the found or
        ' new row.
        Me.New(parent, group, columnIdentityKey, type, StringOperator.None, caseSensitive, allowEmptyValues, target, Nothing)
    End Sub

    ''' <summary>
    ''' Required row of a group column: the AllowedOrNotAllowed row the engine's required checks look for.
    ''' </summary>
    Friend Sub New(parent As ValuesTableWrapper, group As DataModelView.RowViewGroup, columnIdentityKey As String, target As ValidationTarget)
        ' Fixes type AllowedOrNotAllowed, case-insensitive matching and empty values disallowed;
        ' with no items the values cell is dropped.
        Me.New(parent, group, columnIdentityKey, ValuesType.AllowedOrNotAllowed, StringOperator.None, False, False, target, Nothing)
    End Sub

    ''' <summary>
    ''' Required row of a property of a row group category in a model view.
    ''' </summary>
    Friend Sub New(parent As ValuesTableWrapper, groupCategory As DataModel.RowGroupCategory, columnKey As String, target As ValidationTarget, modelView As DataModelView.ModelView)
        ' Unlike the other rule constructors, a reused row keeps all its settings; only a new row
        ' gets the identifying cells, and no values, operator or flag cells are written.
        Initalize(parent.Table)
        Me._row = FindExistingRow(parent, groupCategory, columnKey, ValuesType.AllowedOrNotAllowed, target, modelView)
        If Me._row Is Nothing Then
            Me._row = parent.Table.Rows.Add()
            Me._row.Cells.Add(_modelViewColumn.Key, modelView.InstanceGuid.ToString())
            ' The category is stored by its classification SourceKey, the value FindExistingRow
            ' compares against.
            Me._row.Cells.Add(_groupCategoryKeyColumn.Key, groupCategory.Classification.SourceKey)
            Me._row.Cells.Add(_columnKeyColumn.Key, columnKey)
            Me._row.Cells.Add(_valuesTypeColumn.Key, ValuesType.AllowedOrNotAllowed)
            Me._row.Cells.Add(_validationTargetColumn.Key, target)
        End If
    End Sub

    ''' <summary>
    ''' Find-or-create the group-level require/must-be-empty row for this group and view; the
    ''' searched target is fixed at TableOrDefault.
    ''' </summary>
    Friend Sub New(parent As ValuesTableWrapper, group As DataModelView.RowViewGroup, require As Boolean)
        Dim rowGroupGuid As String = Nothing
        Dim rowModelView As String = Nothing
        Dim target As ValidationTarget = ValidationTarget.TableOrDefault

        Initalize(parent.Table)

        Dim mvString = group.ModelView.InstanceGuid.ToString()


        For Each row As Row In parent.Table.Rows

            If row.Helper.TryGetString(_modelViewColumn, rowModelView) AndAlso mvString <> rowModelView Then Continue For
            If Not row.Helper.TryGetString(_groupGuidColumn.Key, rowGroupGuid) Then Continue For
            If Not rowGroupGuid = group.Guid.ToString() Then Continue For

            ' Either marker key matches, so one row per group and view holds the setting and is
            ' switched below rather than duplicated; the search wants type AllowedOrNotAllowed.
            If HasMatchingColumnAndValueType(row, ValuesRowWrapper.VALUE_REQUIRE_GROUP, ValuesType.AllowedOrNotAllowed, target, _columnKeyColumn, _valuesTypeColumn, _validationTargetColumn) Then
                Me._row = row
                Exit For

            ElseIf HasMatchingColumnAndValueType(row, ValuesRowWrapper.VALUE_MUST_BE_EMPTY, ValuesType.AllowedOrNotAllowed, target, _columnKeyColumn, _valuesTypeColumn, _validationTargetColumn) Then
                Me._row = row
                Exit For
            Else
                Continue For

            End If

        Next


        ' A new row is written with type RequireAnyOf and empty values disallowed; its column key
        ' is set after this block.
        If Me._row Is Nothing Then

            Me._row = parent.Table.Rows.Add()
            Me._row.Cells.Add(_modelViewColumn.Key, mvString)
            Me._row.Cells.Add(_groupGuidColumn.Key, group.Guid.ToString())
            Me._row.Cells.Add(_valuesTypeColumn.Key, ValuesType.RequireAnyOf)
            Me._row.Cells.Add(_validationTargetColumn.Key, target)
            Me._row.Cells.Add(_allowEmptyValuesColumn.Key, False)

        End If


        ' Overwrites the column key on a found or new row, e.g. a row found with MUST_BE_EMPTY
        ' becomes REQUIRE_GROUP when require is True.
        If require Then
            Me._row.Cells.Add(_columnKeyColumn.Key, ValuesRowWrapper.VALUE_REQUIRE_GROUP)

        Else
            Me._row.Cells.Add(_columnKeyColumn.Key, ValuesRowWrapper.VALUE_MUST_BE_EMPTY)

        End If
    End Sub


    ''' <summary>
    ''' Looks up each column by its predefined key and converts it to the field's column type.
    ''' </summary>
    Private Sub Initalize(table As Table)
        Me._modelViewColumn = table.Columns(PredefinedColumnKeys.HU_MODEL_VIEW_COLUMN)
        Me._groupGuidColumn = table.Columns(PredefinedColumnKeys.HU_GROUP_GUID_COLUMN)
        Me._tableKeyColumn = table.Columns(PredefinedColumnKeys.SI_REFERENCED_TABLE_KEY_COLUMN)
        Me._columnKeyColumn = table.Columns(PredefinedColumnKeys.SI_REFERENCED_COLUMN_KEY_COLUMN)
        Me._valuesTypeColumn = table.Columns(PredefinedColumnKeys.SI_VALUES_TYPE_COLUMN)
        Me._validationTargetColumn = table.Columns(PredefinedColumnKeys.SI_VALIDATION_TARGET_COLUMN)
        Me._stringsValuesColumn = table.Columns(PredefinedColumnKeys.SI_VALUES_AS_STRING_LIST_COLUMN)
        Me._allowEmptyValuesColumn = table.Columns(PredefinedColumnKeys.SI_ALLOW_EMPTY_VALUES_COLUMN)
        Me._stringOperatorColumn = table.Columns(PredefinedColumnKeys.SI_STRING_OPERATOR_COLUMN)
        Me._caseSensitiveColumn = table.Columns(PredefinedColumnKeys.SI_CASE_SENSITIVE_COLUMN)
        Me._requireUniqueColumn = table.Columns(PredefinedColumnKeys.SI_REQUIRE_UNIQUE_COLUMN)
        Me._groupCategoryKeyColumn = table.Columns(PredefinedColumnKeys.HU_GROUP_CATEGORY_KEY_COLUMN)

    End Sub


    Public ReadOnly Property Row() As Row
        Get

            Return Me._row
        End Get
    End Property

    ''' <summary>
    ''' Je-li <c>false</c>, je ValuesRowWrapper navázáný na konkrétní sloupece tabulky. Pokud je <c>true</c> je navázaný na celý řádkový pohled.
    ''' </summary>
    Public ReadOnly Property IsGroupWrapper As Boolean
        Get
            ' Depends on GroupGuid returning Guid.Empty for missing or unparsable cells, so such
            ' rows report False.
            Return Not Me.GroupGuid = Guid.Empty
        End Get
    End Property

    Public ReadOnly Property GroupGuid As Guid
        Get
            Dim s As String = String.Empty
            If Not Me._row.Helper.TryGetString(_groupGuidColumn.Key, s) Then Return Guid.Empty

            Dim parsedGuid As Guid
            ' A failed parse gives Guid.Empty instead of throwing.
            If Not TryGetGuid(s, parsedGuid) Then Return Guid.Empty
            Return parsedGuid
        End Get
    End Property
    ''' <summary>
    ''' Je-li true, jedná se o sloupec existující tabulky. Pokud je false, jedná se o sloupec odkazující na samotnou tabulku (PredefinedTableKeys.EU_ROW_GROUP_CATEGORY)
    ''' </summary>
    Public ReadOnly Property IsColumnWrapper As Boolean
        Get
            ' A missing table-key cell reads as empty, so rows scoped only by group or group
            ' category report False.
            Return Not String.IsNullOrEmpty(Me.TableKey)
        End Get
    End Property

    Public ReadOnly Property TableKey As String
        Get
            Dim s As String = String.Empty
            ' A missing cell yields an empty string, never Nothing.
            If Not Me._row.Helper.TryGetString(_tableKeyColumn.Key, s) Then s = String.Empty

            Return s
        End Get
    End Property

    Public ReadOnly Property ColumnKey As String
        Get

            Dim s As String = String.Empty
            If Not Me._row.Helper.TryGetString(_columnKeyColumn.Key, s) Then s = String.Empty

            Return s
        End Get
    End Property

    ''' <summary>
    ''' Returns a fresh list, so edits to it do not reach the row; write through SetStringValues.
    ''' Duplicates are dropped, e.g. stored a, b, a reads back as a, b, and a missing cell gives an
    ''' empty list.
    ''' </summary>
    Public ReadOnly Property StringsValues() As List(Of String)
        Get
            Dim s As New DataModel.CellValues.StringValueList
            Dim list As List(Of String)
            If Not Me._row.Helper.TryGetStringValueList(_stringsValuesColumn.Key, s) Then
                list = New List(Of String)
            Else
                list = New List(Of String)(s.Items)
            End If

            Return list.Distinct.ToList()
        End Get
    End Property

    ''' <summary>
    ''' Nothing removes the cell entirely, while an empty sequence stores an empty list; the
    ''' constructors rely on Nothing to clear values.
    ''' </summary>
    Public Sub SetStringValues(items As IEnumerable(Of String))
        If items Is Nothing Then
            Me._row.Cells.Remove(Me._stringsValuesColumn.Key)
            Exit Sub
        End If

        Me._row.Cells.Add(_stringsValuesColumn.Key, New DataModel.CellValues.StringValueList(items))

    End Sub


    Public ReadOnly Property ReferencedTable As Table
        Get
            ' Looks the key up in the row's own model; an empty TableKey is passed to the lookup
            ' as is.
            Return Me._row.Table.Model.Tables(Me.TableKey)
        End Get
    End Property

    Public ReadOnly Property ReferencedColumn As ColumnBase
        Get
            Dim t = Me._row.Table.Model.Tables(Me.TableKey)

            ' Only a missing table is guarded; the column lookup result is returned as given.
            Return If(t Is Nothing, Nothing, t.Columns(Me.ColumnKey))

        End Get
    End Property


    Public ReadOnly Property Type() As ValuesType
        Get
            ' A missing type cell reads as ValuesType.Unknown via GetValuesType.
            Return GetValuesType(Row, Me._valuesTypeColumn)
        End Get
    End Property


    Public ReadOnly Property StringOperator As StringOperator
        Get
            Dim v As DataModel.CellValues.IntegerValue = Nothing
            ' Defaults to Equal only when no cell is stored; a stored None is returned as None.
            If Me.Row.Helper.TryGetIntegerValue(_stringOperatorColumn, v) Then
                Return v.Value
            Else
                Return StringOperator.Equal
            End If
        End Get
    End Property

    Public ReadOnly Property CaseSensitive As Boolean
        Get
            Dim v As DataModel.CellValues.BooleanValue = Nothing
            ' Defaults differ by flag: missing case sensitivity reads True, while missing
            ' RequireUnique and AllowEmptyValues read False.
            If Not Row.Helper.TryGetBooleanValue(Me._caseSensitiveColumn, v) Then Return True
            Return v.Value
        End Get
    End Property

    Public ReadOnly Property RequireUnique() As Boolean
        Get
            Dim v As DataModel.CellValues.BooleanValue = Nothing
            If Not Row.Helper.TryGetBooleanValue(Me._requireUniqueColumn, v) Then Return False
            Return v.Value
        End Get
    End Property

    Public ReadOnly Property AllowEmptyValues() As Boolean
        Get
            Dim v As DataModel.CellValues.BooleanValue = Nothing
            If Not Row.Helper.TryGetBooleanValue(Me._allowEmptyValuesColumn, v) Then Return False
            Return v.Value
        End Get
    End Property

    Public ReadOnly Property GetValueRuleAsString As String
        Get

            Dim sb As StringBuilder

            sb = New StringBuilder
            ' The uniqueness branch omits the operator label and the values entirely.
            If Me.RequireUnique Then
                sb.Append("All records in row group must have different values.")
            Else
                sb.Append("Values can be shared between more one record in row group.")

                ' An operator without a case here, such as None, makes the whole result empty,
                ' including the case and empty-value lines; labels follow the sharing sentence
                ' with no separator.
                Dim operand = Me.StringOperator
                Select Case operand
                    Case StringOperator.Equal : sb.Append("Allowed values: ")
                    Case StringOperator.NotEqual : sb.Append("NOT allowed values: ")
                    Case StringOperator.Contains : sb.Append("Must contain substring")
                    Case StringOperator.NotContains : sb.Append("Must NOT contain substring")
                    Case StringOperator.StartsWith : sb.Append("Must start with")
                    Case StringOperator.NotStartsWith : sb.Append("Must NOT start with")
                    Case StringOperator.EndsWith : sb.Append("Must end with")
                    Case StringOperator.NotEndsWith : sb.Append("Must NOT end with")
                    Case StringOperator.Match : sb.Append("Must fit regular expression")
                    Case StringOperator.NotMatch : sb.Append("Must NOT fit regular expression")
                    Case StringOperator.[Like] : sb.Append("Must fit wildcard pattern")
                    Case StringOperator.NotLike : sb.Append("Must NOT fit wildcard pattern")
                    Case Else
                        Return String.Empty

                End Select

                AppendValues(sb)
            End If

            ' Example: Equal, values x and y, case-insensitive, empties allowed gives the sharing
            ' sentence directly followed by "Allowed values: x, y", then "(case-insensitive)" and
            ' "Allow empty values" on their own lines.
            sb.Append(Environment.NewLine)
            If Me.CaseSensitive Then
                sb.Append("(case-sensitive)")
            Else
                sb.Append("(case-insensitive)")
            End If

            sb.Append(Environment.NewLine)
            If Me.AllowEmptyValues Then
                sb.Append("Allow empty values")
            Else
                sb.Append("All values must be filled in.")
            End If

            Return sb.ToString()

        End Get
    End Property


    ''' <summary>
    ''' Writes at most 11 values joined by comma and space. With 15 values, i is 10 when the 11th is
    ''' appended and 15 &gt; 11, so "...(and more 4 items)" follows and it returns; with exactly 11
    ''' all print with no suffix.
    ''' </summary>
    Private Sub AppendValues(sb As StringBuilder)
        Dim i = 0
        Dim values = Me.StringsValues()

        For Each item In values
            If i > 0 Then sb.Append(", ")
            sb.Append(item)
            If i = 10 AndAlso values.Count > 11 Then
                sb.Append("...(and more " & (values.Count - 11) & " items)")
                Return
            Else
                i += 1
            End If

        Next


    End Sub


    ''' <summary>
    ''' Search-only counterpart of the table-column constructor, resolving its columns from the
    ''' parent table. Unlike that constructor, a row without a table-key cell is skipped even when
    ''' tableKey is empty.
    ''' </summary>
    Public Shared Function FindExistingRow(parent As ValuesTableWrapper, tableKey As String, columnKey As String, type As ValuesType, target As ValidationTarget, modelView As DataModelView.ModelView) As Row
        Dim rowTableKey As String = String.Empty
        Dim rowValuesType As DataModel.Columns.IntegerColumn = parent.Table.Columns(PredefinedColumnKeys.SI_VALUES_TYPE_COLUMN)
        Dim rowTarget As DataModel.Columns.IntegerColumn = parent.Table.Columns(PredefinedColumnKeys.SI_VALIDATION_TARGET_COLUMN)
        Dim mvString = modelView.InstanceGuid.ToString()

        Dim rowModelView As String = Nothing
        Dim modelViewColumn As DataModel.Columns.StringColumn = parent.Table.Columns(PredefinedColumnKeys.HU_MODEL_VIEW_COLUMN)
        Dim tableKeyColumn As DataModel.Columns.StringColumn = parent.Table.Columns(PredefinedColumnKeys.SI_REFERENCED_TABLE_KEY_COLUMN)
        Dim columnKeyColumn As DataModel.Columns.StringColumn = parent.Table.Columns(PredefinedColumnKeys.SI_REFERENCED_COLUMN_KEY_COLUMN)

        For Each row As Row In parent.Table.Rows

            ' Rows without a model-view cell pass; only rows bound to another view are skipped.
            If row.Helper.TryGetString(modelViewColumn, rowModelView) AndAlso mvString <> rowModelView Then Continue For
            If Not row.Helper.TryGetString(tableKeyColumn.Key, rowTableKey) Then Continue For
            If Not tableKey = rowTableKey Then Continue For
            If Not HasMatchingColumnAndValueType(row, columnKey, type, target, columnKeyColumn, rowValuesType, rowTarget) Then Continue For

            Return row

        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns Nothing when the group's model has no SI_VALUES table, otherwise searches that
    ''' table.
    ''' </summary>
    Public Shared Function FindExistingRow(group As DataModelView.RowViewGroup, columnKey As String, type As ValuesType, target As ValidationTarget) As Row
        Dim t As Table = Nothing
        If Not group.ModelView.Model.Tables.TryGetTable(PredefinedTableKeys.SI_VALUES, t) Then Return Nothing

        Return FindExistingRow(t, group, columnKey, type, target)
    End Function
    Public Shared Function FindExistingRow(parent As ValuesTableWrapper, group As DataModelView.RowViewGroup, columnKey As String, type As ValuesType, target As ValidationTarget) As Row
        Return FindExistingRow(parent.Table, group, columnKey, type, target)
    End Function
    ''' <summary>
    ''' Group search shared by the two overloads above; gc holds first the row's view and then its
    ''' group guid.
    ''' </summary>
    Public Shared Function FindExistingRow(table As Table, group As DataModelView.RowViewGroup, columnKey As String, type As ValuesType, target As ValidationTarget) As Row


        Dim gc As String = Nothing
        Dim modelViewColumn As DataModel.Columns.StringColumn = table.Columns(PredefinedColumnKeys.HU_MODEL_VIEW_COLUMN)
        Dim groupGuidColumn As DataModel.Columns.StringColumn = table.Columns(PredefinedColumnKeys.HU_GROUP_GUID_COLUMN)

        Dim columnKeyColumn As DataModel.Columns.StringColumn = table.Columns(PredefinedColumnKeys.SI_REFERENCED_COLUMN_KEY_COLUMN)
        Dim valuesTypeColumn As DataModel.Columns.IntegerColumn = table.Columns(PredefinedColumnKeys.SI_VALUES_TYPE_COLUMN)
        Dim targetColumn As DataModel.Columns.IntegerColumn = table.Columns(PredefinedColumnKeys.SI_VALIDATION_TARGET_COLUMN)


        Dim mvString = group.ModelView.InstanceGuid.ToString()
        For Each row As Row In table.Rows

            ' Same view rule as the other searches, written positively: a row passes when it has
            ' no model-view cell or its view matches.
            If Not row.Helper.TryGetString(modelViewColumn, gc) OrElse mvString = gc Then

                If Not row.Helper.TryGetString(groupGuidColumn.Key, gc) OrElse Not gc = group.Guid.ToString Then
                    Continue For
                End If

                If Not HasMatchingColumnAndValueType(row, columnKey, type, target, columnKeyColumn, valuesTypeColumn, targetColumn) Then
                    Continue For
                End If

                Return row
            End If
        Next

        Return Nothing
    End Function

    Public Shared Function FindExistingRow(parent As ValuesTableWrapper, groupCategory As DataModel.RowGroupCategory, columnKey As String, type As ValuesType, target As ValidationTarget, modelView As DataModelView.ModelView) As Row
        Return FindExistingRow(parent.Table, groupCategory, columnKey, type, target, modelView)
    End Function
    ''' <summary>
    ''' Group-category search: compares the stored category key with the category's classification
    ''' SourceKey, then the usual column, type and target checks.
    ''' </summary>
    Public Shared Function FindExistingRow(table As Table, groupCategory As DataModel.RowGroupCategory, columnKey As String, type As ValuesType, target As ValidationTarget, modelView As DataModelView.ModelView) As Row
        Dim targetColumn As DataModel.Columns.IntegerColumn = Nothing
        Dim groupColumn As DataModel.Columns.StringColumn = Nothing
        Dim modelViewColumn As DataModel.Columns.StringColumn = Nothing
        Dim columnKeyColumn As DataModel.Columns.StringColumn = Nothing
        Dim valuesTypeColumn As DataModel.Columns.IntegerColumn = Nothing
        Dim rowModelView As String = Nothing
        Dim groupCategoryKey As String = Nothing


        modelViewColumn = table.Columns(PredefinedColumnKeys.HU_MODEL_VIEW_COLUMN)
        groupColumn = table.Columns(PredefinedColumnKeys.HU_GROUP_CATEGORY_KEY_COLUMN)
        columnKeyColumn = table.Columns(PredefinedColumnKeys.SI_REFERENCED_COLUMN_KEY_COLUMN)
        valuesTypeColumn = table.Columns(PredefinedColumnKeys.SI_VALUES_TYPE_COLUMN)
        targetColumn = table.Columns(PredefinedColumnKeys.SI_VALIDATION_TARGET_COLUMN)

        Dim mvString = modelView.InstanceGuid.ToString()
        For Each row As DataModel.Row In table.Rows

            If row.Helper.TryGetString(modelViewColumn, rowModelView) AndAlso mvString <> rowModelView Then Continue For
            If Not row.Helper.TryGetString(groupColumn.Key, groupCategoryKey) Then Continue For
            If Not groupCategoryKey = groupCategory.Classification.SourceKey Then Continue For
            If Not HasMatchingColumnAndValueType(row, columnKey, type, target, columnKeyColumn, valuesTypeColumn, targetColumn) Then Continue For

            Return row

        Next

        Return Nothing
    End Function


    ''' <summary>
    ''' A missing cell gives Unknown; otherwise the stored integer is returned as the enum.
    ''' </summary>
    Private Shared Function GetValuesType(row As Row, typeColumn As DataModel.Columns.IntegerColumn) As ValuesType
        Dim v As DataModel.CellValues.IntegerValue = Nothing
        If Not row.Helper.TryGetIntegerValue(typeColumn, v) Then Return ValuesType.Unknown

        Return v.Value
    End Function

    ''' <summary>
    ''' A missing target cell reads as TableOrDefault, so rows without that cell match searches for
    ''' TableOrDefault.
    ''' </summary>
    Private Shared Function GetValidationTarget(row As Row, targetColumn As DataModel.Columns.IntegerColumn) As ValidationTarget
        Dim v As DataModel.CellValues.IntegerValue = Nothing

        If row.Helper.TryGetIntegerValue(targetColumn, v) Then
            Return v.Value

        Else
            Return ValidationTarget.TableOrDefault

        End If


    End Function

    ''' <summary>
    ''' A row without a column-key cell never matches; the column key is checked first, then values
    ''' type, then target, each by exact equality.
    ''' </summary>
    Private Shared Function HasMatchingColumnAndValueType(row As Row, columnKey As String, type As ValuesType, target As ValidationTarget, columnKeyColumn As DataModel.Columns.StringColumn, typeColumn As DataModel.Columns.IntegerColumn, targetColumn As DataModel.Columns.IntegerColumn) As Boolean
        Dim s As String = String.Empty

        If Not row.Helper.TryGetString(columnKeyColumn.Key, s) OrElse columnKey <> s Then Return False
        If GetValuesType(row, typeColumn) <> type Then Return False
        If GetValidationTarget(row, targetColumn) <> target Then Return False

        Return True

    End Function
End Class
