' Classifies the distinct string values of a column into passed, failed and not-validated sets
' against a value rule read through ValuesRowWrapper. Both private constructors only gather a map
' from each non-empty value to its row count and hand it, with the rule wrapper, to Validate,
' which fills the sets. One constructor reads a table column's filtered-in index and the other a
' row-view group column index. Callers go through the GetInstance overloads; the table overload
' returns Nothing unless the column is an in-scope string column with single aggregation.
' ResolveOperator and ValidateStringValue carry the matching: a negated operator becomes its
' positive form plus a flag, and a value then passes only when no rule value matches.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Query

''' <summary>
''' Defines the rules and validates the string values for particular column in a table.
''' </summary>
Partial Public Class StringValuesValidator

    Private _isValid As Boolean
    Private _passedValues As HashSet(Of String)
    Private _failedValues As HashSet(Of String)
    Private _notValidatedValues As HashSet(Of String)

    Private _values As HashSet(Of String)
    Private _hasEmptyValue As Boolean
    Private _emptyValuesAreAllowed As Boolean

    Private _valueRule As String

    Private _requireUniqueValues As Boolean

    ''' <summary>
    ''' Validates the filtered-in values of a table column against the column's value rule.
    ''' </summary>
    Private Sub New(columnKey As Identification.ColumnKey, target As ValidationTarget, iee As IncludeExcludeEngine)
        Dim column As ColumnBase = Nothing
        Dim tableView As TableView = Nothing
        Dim columnView As ColumnView = Nothing
        Dim wrapper As ValuesRowWrapper = Nothing
        Dim valueRowCounts As New Dictionary(Of String, Integer)
        Dim hasEmptyValue As Boolean
        ' The column must be found in the model, its table must be in scope in the model view, and
        ' the column must be in scope in that table. If any lookup fails, the map stays empty and
        ' wrapper stays Nothing, so Validate yields an invalid validator with no values.
        If iee.Model.Tables.TryGetColumn(columnKey, column) AndAlso
            iee.ModelView.InScopeTables.TryGetTable(column.Table.Key, tableView) AndAlso
            tableView.InScopeColumns.TryGetColumn(columnKey, columnView) Then
            Dim index As ColumnViewIndexBase = columnView.GetIndex(False)
            For Each value In index.GetFilteredInCellValues()
                ' Nothing cell values are the empty value. They are kept out of the map and
                ' reported only through hasEmptyValue.
                If value IsNot Nothing Then valueRowCounts(DirectCast(value, StringValue).Value) = index.GetFilteredInRowsForCellValue(value).Count
            Next
            hasEmptyValue = index.HasEmptyFilteredInValue
            ' The Try result is ignored; when no rule row exists, wrapper remains Nothing.
            Call New ValuesTableWrapper(iee.Model).TryGetExistingRowWrapper(column, ValuesType.AllowedOrNotAllowed, target, iee.ModelView, wrapper)
        End If
        Validate(wrapper, valueRowCounts, hasEmptyValue)
    End Sub

    ''' <summary>
    ''' Validates the values of a group column against the given value rule.
    ''' </summary>
    Private Sub New(index As RowViewGroupColumnValueIndex, iee As IncludeExcludeEngine, vrw As ValuesRowWrapper)
        Dim valueRowCounts As New Dictionary(Of String, Integer)
        For Each item In index.Values
            ' The count is the number of group rows holding the value and drives the uniqueness
            ' check; for example, "A" held in 3 rows maps to 3.
            If item.Key IsNot Nothing Then valueRowCounts(DirectCast(item.Key, StringValue).Value) = item.Value.Count
        Next
        Validate(vrw, valueRowCounts, index.HasEmptyValueRows)
    End Sub

    ''' <summary>
    ''' Sorts each value into passed, failed or not validated. Without a rule every value stays
    ''' not validated; with uniqueness required, a value held by more than one row fails.
    ''' </summary>
    Private Sub Validate(wrapper As ValuesRowWrapper, valueRowCounts As Dictionary(Of String, Integer), hasEmptyValue As Boolean)
        ' The sets are created before the early return, so every property reads a non-null
        ' collection even when there is no rule.
        _passedValues = New HashSet(Of String)
        _failedValues = New HashSet(Of String)
        _notValidatedValues = New HashSet(Of String)
        _values = New HashSet(Of String)
        _hasEmptyValue = hasEmptyValue
        _isValid = wrapper IsNot Nothing
        ' Without a rule row, IsValid is False and every collected value lands in the
        ' not-validated set.
        If wrapper Is Nothing Then
            _notValidatedValues.UnionWith(valueRowCounts.Keys)
            Return
        End If
        ' The rule fields are set before the loop because HasValidation reads _values and
        ' _requireUniqueValues.
        _values.UnionWith(wrapper.StringsValues)
        _emptyValuesAreAllowed = wrapper.AllowEmptyValues
        _requireUniqueValues = wrapper.RequireUnique
        _valueRule = wrapper.GetValueRuleAsString
        Dim resolved As StringOperator
        Dim negative As Boolean
        ResolveOperator(wrapper.StringOperator, resolved, negative)
        For Each item In valueRowCounts
            If Not HasValidation Then
                _notValidatedValues.Add(item.Key)
            ElseIf (_requireUniqueValues AndAlso item.Value > 1) OrElse
                (_values.Count > 0 AndAlso Not ValidateStringValue(item.Key, wrapper.StringOperator, resolved, wrapper.CaseSensitive, negative, _values)) Then
                _failedValues.Add(item.Key)
            Else
                _passedValues.Add(item.Key)
            End If
        Next
    End Sub

    Friend Shared Function GetInstance(tableKey As Identification.TableKey, columnKey As Identification.ColumnKey, target As ValidationTarget, iee As IncludeExcludeEngine) As StringValuesValidator
        Dim TView As TableView = Nothing
        If iee.ModelView.InScopeTables.TryGetTable(tableKey, TView) Then
            Dim columnView As ColumnView = Nothing
            If TView.InScopeColumns.TryGetColumn(columnKey, columnView) Then
                ' Other column types or aggregations get no validator.
                If columnView.ColumnType = ColumnType.String AndAlso columnView.AggregationType = AggregationType.Single Then
                    Return New StringValuesValidator(columnKey, target, iee)
                End If
            End If
        Else
            Return Nothing
        End If
        Return Nothing
    End Function

    Friend Shared Function GetInstance(index As RowViewGroupColumnValueIndex, iee As IncludeExcludeEngine, vrw As ValuesRowWrapper) As StringValuesValidator
        Return New StringValuesValidator(index, iee, vrw)
    End Function

    ''' <summary>
    ''' Uses the same scope, type and aggregation gate as GetInstance. It then only asks whether a
    ''' rule row exists for the TableOrDefault target, without reading any cell values.
    ''' </summary>
    Public Shared Function GetHasValidation(tableKey As Identification.TableKey, columnKey As Identification.ColumnKey, modelView As DataModelView.ModelView) As Boolean
        Dim column As ColumnView = Nothing
        Dim tableView As TableView = Nothing
        If modelView.InScopeTables.TryGetTable(tableKey, tableView) Then
            If tableView.InScopeColumns.TryGetColumn(columnKey, column) AndAlso
                column.ColumnType = ColumnType.String AndAlso
                column.AggregationType = AggregationType.Single Then

                Dim tw As New ValuesTableWrapper(modelView.Model)
                Return tw.HasExistingRowWrapper(column.ModelColumn,
                                                ValuesType.AllowedOrNotAllowed,
                                                 ValidationTarget.TableOrDefault, modelView)
            End If
        Else
            Return False
        End If
        Return False
    End Function

    Public ReadOnly Property IsValid As Boolean
        Get
            Return Me._isValid
        End Get
    End Property

    Public ReadOnly Property HasValidation As Boolean
        Get
            ' A rule row may exist yet define neither allowed values nor uniqueness. In that case
            ' IsValid is True while HasValidation is False, and all values stay not validated.
            Return Me._values.Count > 0 OrElse Me._requireUniqueValues
        End Get
    End Property

    Public ReadOnly Property EmptyValuesAreAllowed As Boolean
        Get
            Return Me._emptyValuesAreAllowed
        End Get
    End Property

    Public ReadOnly Property HasPassedValues As Boolean
        Get
            Return Me._passedValues.Count > 0
        End Get
    End Property

    Public ReadOnly Property PassedValues As HashSet(Of String)
        Get
            Return Me._passedValues
        End Get
    End Property

    Public ReadOnly Property HasFailedValues As Boolean
        Get
            Return Me._failedValues.Count > 0
        End Get
    End Property

    Public ReadOnly Property FailedValues As HashSet(Of String)
        Get
            Return Me._failedValues
        End Get
    End Property

    Public ReadOnly Property HasNotValidatedValues As Boolean
        Get
            Return Me._notValidatedValues.Count > 0
        End Get
    End Property

    Public ReadOnly Property NotValidatedValues As HashSet(Of String)
        Get
            Return Me._notValidatedValues
        End Get
    End Property

    Public ReadOnly Property AllowedValues As HashSet(Of String)
        Get
            Return Me._values
        End Get
    End Property

    Public ReadOnly Property HasRowsWithEmptyValue As Boolean
        Get
            Return Me._hasEmptyValue
        End Get
    End Property

    Public ReadOnly Property ValueRule As String
        Get
            Return Me._valueRule
        End Get
    End Property

    Public ReadOnly Property RequireUniqueValues As Boolean
        Get
            Return Me._requireUniqueValues
        End Get
    End Property

    ''' <summary>
    ''' For example, NotContains gives Contains with negative True. A positive operator maps to
    ''' itself, and any other input gives None with negative False.
    ''' </summary>
    Friend Shared Sub ResolveOperator(input As StringOperator, ByRef output As StringOperator, ByRef negative As Boolean)
        Select Case input
            Case StringOperator.NotEqual
                output = StringOperator.Equal
                negative = True
            Case StringOperator.NotContains
                output = StringOperator.Contains
                negative = True
            Case StringOperator.NotStartsWith
                output = StringOperator.StartsWith
                negative = True
            Case StringOperator.NotEndsWith
                output = StringOperator.EndsWith
                negative = True
            Case StringOperator.NotLike
                output = StringOperator.Like
                negative = True
            Case StringOperator.NotMatch
                output = StringOperator.Match
                negative = True
            Case StringOperator.Equal,
                 StringOperator.Contains,
                 StringOperator.StartsWith,
                 StringOperator.EndsWith,
                 StringOperator.Like,
                 StringOperator.Match
                output = input
                negative = False
            Case Else
                output = StringOperator.None
                negative = False
        End Select
    End Sub

    ''' <summary>
    ''' Returns True when hayStack satisfies the rule against the needle set. Validate calls it only
    ''' when at least one needle exists.
    ''' </summary>
    Friend Shared Function ValidateStringValue(hayStack As String,
                                               stringOperator As StringOperator,
                                               stringOperatorResolved As StringOperator,
                                               caseSensitive As Boolean,
                                               negative As Boolean,
                                               needles As HashSet(Of String)) As Boolean

        ' The condition holds for a case-sensitive Equal, where an exact set lookup replaces the
        ' loop; a case-insensitive Equal goes through the loop below.
        If stringOperator = StringOperator.Equal AndAlso Not caseSensitive = False Then
            If needles.Contains(hayStack) Then
                Return True
            Else
                Return False
            End If
        End If

        ' A negated rule rejects on the first needle that matches the positive form. For example,
        ' NotContains with {"tmp"} returns False for "tmp_wall" and True for "wall".
        If negative Then
            For Each needle As String In needles
                If Engine.ResolveStringMatch(hayStack, stringOperatorResolved, caseSensitive, needle) Then
                    Return False
                End If
            Next

            Return True
        Else
            ' A positive rule accepts on the first needle match. It passes the original operator,
            ' which for positive operators equals the resolved one.
            For Each needle As String In needles
                If Engine.ResolveStringMatch(hayStack, stringOperator, caseSensitive, needle) Then
                    Return True
                End If
            Next

            Return False
        End If
    End Function

End Class
