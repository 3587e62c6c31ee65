' Builds one rule-based row group from a template definition that selects rows by property values,
' or returns Nothing when any criterion in the definition cannot be turned into a query. The
' definition's parts come as groups: the groups are combined under an Or branch, and the parts
' inside a group share an And branch. Each part becomes a row query made of a table filter and a
' value test whose kind follows the common type of the matched columns. When there is one group,
' all parts use the same tables, none carries its own query and the tables are not "all", one
' shared row query collects every part's items and becomes the rule directly. Failures are
' reported through ReportAppError only when shouldLogInvalidCriteria is set, and they never stop
' the loop.
Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.Units
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem

Partial Public Class TemplateEngine

#Region "Private Methods"

    ''' <summary>
    '''     Creates a RuleBasedRowGroup as specified in the Template.
    '''     Return Nothing if a RuleBasedRowGroup cannot be created.
    ''' </summary>
    <MethodImplAttribute(MethodImplOptions.NoInlining)> Private Function SetupRuleBasedRowGroupForClass _
            (ByVal e As DefineGroupBasedOnPropertyValues,
             ByVal allUnitDefinitions As Dictionary(Of UnitType, UnitDefinitionBase),
             ByVal cls As ClassificationBase,
             ByVal mv As Belritro.Simplebim.Developer.Core.DataCube.DataModelView.ModelView,
             ByVal shouldLogInvalidCriteria As Boolean) _
                As Belritro.Simplebim.Developer.Core.DataCube.DataModel.RuleBasedRowGroup
        ' Set to True whenever a part yields no usable query. Any True at the end makes the
        ' function return Nothing, so one failing part discards the whole group.
        Dim _hasValidCriteria As Boolean = False
        Dim _mdl As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model = mv.Model

        ' The group is created before any criterion is checked. When a part later fails, it is
        ' dropped: Nothing is returned and SetParentGroup is never called for it.
        Dim _rg As New DataModel.RuleBasedRowGroup(e.GroupName, cls, _mdl)

        ' The outer list is combined with Or and each inner list with And. For [[A,B],[C]], the
        ' rule becomes an Or branch that holds an And branch of A and B, plus C's query added
        ' directly.
        Dim andPartGroups As List(Of List(Of TemplateItem.DefineGroupBasedOnPropertyValuesPart)) = e.AndPartGroups
        ' The shared query. When it is not Nothing, every valid part adds its items to it and it
        ' becomes the rule at the acceptance step instead of any branch.
        Dim rowQuery As Belritro.Simplebim.Developer.Core.DataCube.Query.ModelRowQuery = Nothing
        Dim objectClassIdentities As List(Of IdentityBase)
        Dim t As DataModel.Table = Nothing
        Dim tqi As Belritro.Simplebim.Developer.Core.DataCube.Query.TableIdentityQueryItem = Nothing
        ' True only when the shared query already holds a table filter. Later parts then skip
        ' building their own table item because all parts use the same tables.
        Dim hasTableIdentityQuery As Boolean = False
        ' AndAlso short-circuits, so e.Parts.First and its first table name are read only when the
        ' earlier tests pass. "All" is excluded because that path scans every in-scope table and
        ' adds no table filter at all.
        If andPartGroups.Count = 1 AndAlso e.AllPartsUseSameTables AndAlso
            Not e.SomePartsHaveQueries AndAlso
            Not (e.Parts.First.TableKeysOrNames(0).Equals("all", StringComparison.OrdinalIgnoreCase)) Then
            ' Created before any table is resolved, so the shared query exists even when no table
            ' resolves. In that case hasTableIdentityQuery stays False, and each part adds its own
            ' table item to this same query.
            rowQuery = New Belritro.Simplebim.Developer.Core.DataCube.Query.ModelRowQuery(_mdl)
            objectClassIdentities = New List(Of IdentityBase)
            For Each table_key_or_name As String In e.Parts.First.TableKeysOrNames
                ' Table names that fail to resolve are skipped; t receives the resolved table,
                ' whose SourceIdentity feeds the table filter.
                If TryFindObjectClassIdentity(table_key_or_name, e, _mdl, True, t) Then
                    objectClassIdentities.Add(t.SourceIdentity)
                End If
            Next

            ' For tables ["X","Y"] where only X resolves, the filter holds X alone. When none
            ' resolve, no table filter is added and hasTableIdentityQuery stays False.
            If (objectClassIdentities.Count > 0) Then
                tqi = New Belritro.Simplebim.Developer.Core.DataCube.Query.TableIdentityQueryItem(objectClassIdentities)
                rowQuery = New Belritro.Simplebim.Developer.Core.DataCube.Query.ModelRowQuery(_mdl)
                rowQuery.AddQueryItem(tqi)
                hasTableIdentityQuery = True
            End If
        End If

        Dim _rowQueryBranch As Belritro.Simplebim.Developer.Core.DataCube.Query.ModelRowQueryBranch = Nothing
        ' A single group without a shared query gets an And branch, and several groups get an Or
        ' branch. A single group with a shared query leaves the branch Nothing, because its rule
        ' is always assigned from the shared query.
        If andPartGroups.Count = 1 Then
            If rowQuery Is Nothing Then
                _rowQueryBranch = New Belritro.Simplebim.Developer.Core.DataCube.Query.ModelRowQueryBranch(
                    Belritro.Simplebim.Developer.Core.DataCube.Query.QueryBranchLogic.And, mv.Model)
            End If
        Else
            _rowQueryBranch = New Belritro.Simplebim.Developer.Core.DataCube.Query.ModelRowQueryBranch(
                Belritro.Simplebim.Developer.Core.DataCube.Query.QueryBranchLogic.Or, mv.Model)
        End If
        For Each andPartGroup As List(Of TemplateItem.DefineGroupBasedOnPropertyValuesPart) In andPartGroups
            Dim andBranch As Belritro.Simplebim.Developer.Core.DataCube.Query.ModelRowQueryBranch
            ' No And sub-branch is needed with a shared query or for a one-part group. A one-part
            ' group's query goes straight into _rowQueryBranch at the acceptance step.
            If Not rowQuery Is Nothing OrElse
                    andPartGroup.Count = 1 Then
                andBranch = Nothing
            Else
                ' With one group and no shared query, this nests an And branch inside the
                ' top-level And branch.
                andBranch = _rowQueryBranch.AddAndBranch
            End If
            For Each part As TemplateItem.DefineGroupBasedOnPropertyValuesPart In andPartGroup
                ' Stays Nothing for a part that has no own query and is not IsValid. The
                ' acceptance check then fails and the whole group is discarded.
                Dim _rowQuery As Belritro.Simplebim.Developer.Core.DataCube.Query.ModelRowQuery = Nothing
                Dim addedQueryItem As Boolean
                Dim foundObjectClasses As Boolean
                ' A part's own query is used as it stands. No table or column resolution and no
                ' type check is done for it, though its IsValid is still checked at the acceptance
                ' step.
                If part.HasQuery Then
                    _rowQuery = part.Query
                    addedQueryItem = True
                ElseIf part.IsValid Then
                    ' Both flags are reset per part; addedQueryItem must become True for the part
                    ' to count as accepted.
                    foundObjectClasses = False
                    addedQueryItem = False
                    ' With a shared query, this part's items join the same object as every other
                    ' part's, instead of a fresh per-part query.
                    If Not rowQuery Is Nothing Then
                        _rowQuery = rowQuery
                    Else
                        _rowQuery = New Belritro.Simplebim.Developer.Core.DataCube.Query.ModelRowQuery(_mdl)
                    End If

                    ' A single empty column key means the criterion is table membership only, with
                    ' no value test.
                    If part.ColumnKeysOrNames.Count = 1 AndAlso
                            String.IsNullOrEmpty(part.ColumnKeysOrNames(0)) Then
                        ' The shared query already filters on exactly these tables because all
                        ' parts use the same tables, so nothing needs to be added for this part.
                        If hasTableIdentityQuery Then
                            addedQueryItem = True
                        Else
                            objectClassIdentities = New List(Of IdentityBase)
                            For Each table_key_or_name As String In part.TableKeysOrNames
                                If TryFindObjectClassIdentity(table_key_or_name, part, _mdl, True, t) Then
                                    objectClassIdentities.Add(t.SourceIdentity)
                                End If
                            Next
                            If (objectClassIdentities.Count > 0) Then
                                tqi = New Belritro.Simplebim.Developer.Core.DataCube.Query.TableIdentityQueryItem(
                                    objectClassIdentities)
                                _rowQuery.AddQueryItem(tqi)
                                foundObjectClasses = True
                            End If
                            ' Only the logging depends on shouldLogInvalidCriteria. addedQueryItem
                            ' stays False either way, so the part fails.
                            If Not foundObjectClasses Then
                                If shouldLogInvalidCriteria Then
                                    Me.ReportAppError(
                                        "Group was not created because no valid object classes were found", part)
                                End If
                            Else
                                addedQueryItem = True
                            End If
                        End If
                    Else
                        ' columnIdentities are the identities handed to the value query item, and
                        ' matchedColumns are the column objects used for the type checks below.
                        ' Both are deduplicated, so a column met through several tables counts
                        ' once.
                        Dim columnIdentities As New List(Of IdentityBase)
                        Dim matchedColumns As New Belritro.Simplebim.Developer.Core.DataCube.Query.ColumnCollection
                        ' The "all" test is case-insensitive and applies only when it is the sole
                        ' table entry. ["All"] takes this path, while ["all","X"] goes through
                        ' normal table resolution.
                        If part.TableKeysOrNames.Count = 1 AndAlso
                        part.TableKeysOrNames(0).Equals("all", StringComparison.OrdinalIgnoreCase) Then
                            ' No table filter is added on this path, so the query spans every
                            ' in-scope table. A resolved column whose key is absent from that
                            ' table's Columns is ignored.
                            For Each inScopeTable In mv.InScopeTables
                                For Each colkeyorname In part.ColumnKeysOrNames
                                    Dim col As IdentityBase = Nothing
                                    If TryGetColumnIdentity(colkeyorname, part, inScopeTable.ModelTable, False, col) Then
                                        Dim mtc As Belritro.Simplebim.Developer.Core.DataCube.DataModel.ColumnBase =
                                            inScopeTable.ModelTable.Columns(col.Key)
                                        If Not mtc Is Nothing Then
                                            If Not columnIdentities.Contains(col) Then
                                                columnIdentities.Add(col)
                                            End If
                                            If Not matchedColumns.Contains(mtc) Then
                                                matchedColumns.Add(mtc)
                                            End If
                                        End If
                                    End If
                                Next
                            Next

                            ' On this path foundObjectClasses only means that at least one column
                            ' matched in some in-scope table.
                            If matchedColumns.Count > 0 Then
                                foundObjectClasses = True
                            End If

                        Else
                            ' Explicit tables are used here: each resolved table adds its identity
                            ' to the filter and is searched for every requested column.
                            objectClassIdentities = New List(Of IdentityBase)
                            For Each table_key_or_name As String In part.TableKeysOrNames
                                If TryFindObjectClassIdentity(table_key_or_name, part, _mdl, True, t) Then
                                    ' When the shared query already filters on the tables, the
                                    ' table is still resolved here only to look up its columns.
                                    If Not hasTableIdentityQuery Then
                                        objectClassIdentities.Add(t.SourceIdentity)
                                    End If
                                    For Each colkeyorname In part.ColumnKeysOrNames
                                        Dim col As IdentityBase = Nothing
                                        ' Columns are resolved per table, so the same key found in
                                        ' two tables adds one identity but may add two distinct
                                        ' column objects to matchedColumns.
                                        If TryGetIdentity(colkeyorname, t, col) Then
                                            If Not columnIdentities.Contains(col) Then
                                                columnIdentities.Add(col)
                                            End If
                                            Dim mtc As DataModel.ColumnBase = t.Columns(col.Key)
                                            If Not matchedColumns.Contains(mtc) Then
                                                matchedColumns.Add(mtc)
                                            End If
                                        End If
                                    Next
                                End If
                            Next

                            ' With a shared table filter, object classes count as found even if
                            ' none of this part's tables resolved. Missing columns are then caught
                            ' by the empty columnIdentities check.
                            If hasTableIdentityQuery Then
                                foundObjectClasses = True
                            ElseIf (objectClassIdentities.Count > 0) Then
                                tqi = New Belritro.Simplebim.Developer.Core.DataCube.Query.TableIdentityQueryItem(
                                    objectClassIdentities)
                                _rowQuery.AddQueryItem(tqi)
                                foundObjectClasses = True
                            End If
                        End If

                        ' The first column sets the common type, and any later column of another
                        ' type sets the mismatch flag. For [Double, Double], the resolved type is
                        ' Double; for [Double, String], a type mismatch is reported.
                        Dim resolvedColumnType As ColumnType = ColumnType.Unknown
                        Dim resolvedUnitType As UnitType = UnitType.Unknown
                        Dim columnTypeMismatch As Boolean = False
                        Dim columnUnitTypeMismatch As Boolean = False
                        For Each c In matchedColumns
                            If resolvedColumnType = ColumnType.Unknown Then
                                resolvedColumnType = c.ColumnType
                            ElseIf Not c.ColumnType = resolvedColumnType Then
                                columnTypeMismatch = True
                            End If
                            ' Unit types are compared only while all types agree and are
                            ' MeasureValue. Two measure columns with different unit types set
                            ' columnUnitTypeMismatch.
                            If Not columnTypeMismatch AndAlso resolvedColumnType = ColumnType.MeasureValue Then
                                ' This assignment relies on every column of type MeasureValue
                                ' being a MeasureValueColumnBase.
                                Dim mc As DataModel.Columns.MeasureValueColumnBase = c
                                If resolvedUnitType = UnitType.Unknown Then
                                    resolvedUnitType = mc.UnitType
                                ElseIf Not resolvedUnitType = mc.UnitType Then
                                    columnUnitTypeMismatch = True
                                End If
                            End If
                        Next

                        ' The checks run in a fixed order and only the first that applies is
                        ' reported. A part with no columns is reported as such even if its tables
                        ' also failed to resolve.
                        If columnIdentities.Count = 0 Then
                            If shouldLogInvalidCriteria Then
                                Me.ReportAppError(
                                    "Group was not created because no valid properties were found", part)
                            End If
                        ElseIf columnTypeMismatch Then
                            If shouldLogInvalidCriteria Then
                                Me.ReportAppError(
                                    "Group was not created because there was a property type mismatch", part)
                            End If
                        ElseIf columnUnitTypeMismatch Then
                            If shouldLogInvalidCriteria Then
                                Me.ReportAppError(
                                    "Group was not created because there was a unit type mismatch", part)
                            End If
                        Else
                            ' Here no table of the part resolved, so although columns and types
                            ' agree, there is no table filter to attach.
                            If Not foundObjectClasses Then
                                If shouldLogInvalidCriteria Then
                                    Me.ReportAppError(
                                        "Group was not created because no valid object classes were found", part)
                                End If
                            Else
                                ' The value test follows the resolved column type. A type not
                                ' listed here adds nothing, so addedQueryItem stays False and the
                                ' part fails.
                                Select Case resolvedColumnType
                                    Case ColumnType.Boolean
                                        Dim bqi As Belritro.Simplebim.Developer.Core.DataCube.Query.BooleanValueQueryItem =
                                            Nothing
                                        ' An empty find value tests that the property is empty. A
                                        ' non-empty value that ResolveBoolean cannot turn into
                                        ' True or False is reported and leaves bqi Nothing.
                                        If part.FirstFindValueAsString Is Nothing OrElse
                                            part.FirstFindValueAsString.Length = 0 Then
                                            bqi = New Belritro.Simplebim.Developer.Core.DataCube.Query.
                                                BooleanValueQueryItem(
                                                columnIdentities, LogicalOperator.IsEmpty)
                                        Else
                                            Dim bv As Boolean? = TemplateItemBase.ResolveBoolean(part.FirstFindValueAsString)
                                            If bv.HasValue Then
                                                bqi = New Belritro.Simplebim.Developer.Core.DataCube.Query.
                                                    BooleanValueQueryItem(
                                                    columnIdentities, LogicalOperator.Equal, bv.Value)
                                            ElseIf shouldLogInvalidCriteria Then
                                                Me.ReportAppError("Group was not created because the Yes/No Value is invalid", part)
                                            End If
                                        End If
                                        If Not bqi Is Nothing Then
                                            addedQueryItem = True
                                            _rowQuery.AddQueryItem(bqi)
                                        End If
                                    Case ColumnType.Double
                                        Dim dvqi As Belritro.Simplebim.Developer.Core.DataCube.Query.DoubleValueQueryItem =
                                            Nothing
                                        ' A missing operator is rejected first, even when the find
                                        ' value is empty.
                                        Dim op As NumericOperator = part.FindNumericOperatorResolved
                                        If op = Belritro.Simplebim.Developer.Core.DataCube.Query.NumericOperator.NotSpecified _
                                        Then
                                            If shouldLogInvalidCriteria Then
                                                Me.ReportAppError(
                                                "Group was not created because the Numeric Operator is missing",
                                                part)
                                            End If
                                        ElseIf part.FirstFindValueAsString Is Nothing OrElse part.FirstFindValueAsString.Length = 0 Then
                                            ' With an empty find value, Equal becomes an IsEmpty
                                            ' test and NotEqual an IsNotEmpty test. Any other
                                            ' operator, for example a greater-than, is reported as
                                            ' a missing value.
                                            If op = NumericOperator.Equal Then
                                                dvqi = New Belritro.Simplebim.Developer.Core.DataCube.Query.
                                                    DoubleValueQueryItem(
                                                    columnIdentities, NumericOperator.IsEmpty, Double.MinValue, Nothing, 0)
                                            ElseIf op = NumericOperator.NotEqual Then
                                                dvqi = New Belritro.Simplebim.Developer.Core.DataCube.Query.
                                                    DoubleValueQueryItem(
                                                        columnIdentities, NumericOperator.IsNotEmpty, Double.MinValue, Nothing, 0
                                                        )
                                            ElseIf shouldLogInvalidCriteria Then
                                                Me.ReportAppError(
                                                    "Group was not created because the Numeric Value is missing", part)
                                            End If
                                        Else
                                            ' A value that ParseNullableDouble cannot parse comes
                                            ' back as Nothing and is reported as invalid.
                                            Dim dv As Double? = ParseNullableDouble(part.FirstFindValueAsString, Nothing)
                                            If dv Is Nothing Then
                                                If shouldLogInvalidCriteria Then
                                                    Me.ReportAppError(
                                                        "Group was not created because the Numeric Value is invalid", part)
                                                End If
                                            Else
                                                dvqi = New Belritro.Simplebim.Developer.Core.DataCube.Query.
                                                    DoubleValueQueryItem(
                                                        columnIdentities, part.FindNumericOperatorResolved, dv.Value, Nothing, 0)
                                            End If
                                        End If
                                        If Not dvqi Is Nothing Then
                                            addedQueryItem = True
                                            _rowQuery.AddQueryItem(dvqi)
                                        End If
                                    Case ColumnType.Integer
                                        Dim ivqi As Belritro.Simplebim.Developer.Core.DataCube.Query.IntegerValueQueryItem =
                                            Nothing
                                        ' The Integer case follows the same operator and
                                        ' empty-value rules as Double, with ParseNullableInteger
                                        ' deciding validity.
                                        Dim op As NumericOperator = part.FindNumericOperatorResolved
                                        If op = Belritro.Simplebim.Developer.Core.DataCube.Query.NumericOperator.NotSpecified _
                                        Then
                                            If shouldLogInvalidCriteria Then
                                                Me.ReportAppError(
                                                "Group was not created because the Numeric Operator is missing",
                                                part)
                                            End If
                                        ElseIf part.FirstFindValueAsString Is Nothing OrElse part.FirstFindValueAsString.Length = 0 Then
                                            If op = Belritro.Simplebim.Developer.Core.DataCube.Query.NumericOperator.
                                                Equal Then
                                                ivqi = New Belritro.Simplebim.Developer.Core.DataCube.Query.
                                                    IntegerValueQueryItem(
                                                    columnIdentities, NumericOperator.IsEmpty, Int32.MinValue)
                                            ElseIf op = Belritro.Simplebim.Developer.Core.DataCube.Query.NumericOperator.
                                                NotEqual Then
                                                ivqi = New Belritro.Simplebim.Developer.Core.DataCube.Query.
                                                    IntegerValueQueryItem(
                                                        columnIdentities, NumericOperator.IsNotEmpty,
                                                        Int32.MinValue)
                                            ElseIf shouldLogInvalidCriteria Then
                                                Me.ReportAppError(
                                                    "Group was not created because the Numeric Value is missing", part)
                                            End If
                                        Else
                                            ' Text that ParseNullableInteger rejects leaves iv as
                                            ' Nothing and is reported as invalid.
                                            Dim iv As Integer? = ParseNullableInteger(part.FirstFindValueAsString, Nothing)
                                            If iv Is Nothing Then
                                                If shouldLogInvalidCriteria Then
                                                    Me.ReportAppError(
                                                        "Group was not created because the Numeric Value is invalid", part)
                                                End If
                                            Else
                                                ivqi = New Belritro.Simplebim.Developer.Core.DataCube.Query.
                                                    IntegerValueQueryItem(
                                                        columnIdentities, op, iv.Value)
                                            End If
                                        End If
                                        If Not ivqi Is Nothing Then
                                            addedQueryItem = True
                                            _rowQuery.AddQueryItem(ivqi)
                                        End If
                                    Case ColumnType.String
                                        ' Text tests need only an operator, and an empty find
                                        ' value is allowed. Every entry of FindValues is passed,
                                        ' not just the first, together with the part's
                                        ' case-sensitivity setting.
                                        If part.FindStringOperatorResolved =
                                            Belritro.Simplebim.Developer.Core.DataCube.Query.StringOperator.Unknown Then
                                            If shouldLogInvalidCriteria Then
                                                Me.ReportAppError(
                                                    "Group was not created because the Text Operator is missing", part)
                                            End If
                                        Else
                                            Dim sqi As New Query.StringValueQueryItem(
                                                columnIdentities, part.FindStringOperatorResolved, part.FindCaseSensitiveResolved,
                                                part.FindValues)
                                            addedQueryItem = True
                                            _rowQuery.AddQueryItem(sqi)
                                        End If
                                    Case ColumnType.MeasureValue
                                        Dim mvqi As Belritro.Simplebim.Developer.Core.DataCube.Query.MeasureValueQueryItem =
                                            Nothing
                                        ' Measure values need an operator; empty-value handling
                                        ' and parsing follow the Double case, with a unit
                                        ' definition added.
                                        Dim op As NumericOperator = part.FindNumericOperatorResolved
                                        If op = Belritro.Simplebim.Developer.Core.DataCube.Query.NumericOperator.NotSpecified _
                                        Then
                                            If shouldLogInvalidCriteria Then
                                                Me.ReportAppError(
                                                "Group was not created because the Numeric Operator is missing",
                                                part)
                                            End If
                                        Else
                                            ' The unit definition comes from allUnitDefinitions
                                            ' under the common unit type of the matched columns,
                                            ' falling back to the model's Units. The same ut is
                                            ' passed to every measure item built below.
                                            Dim ut As UnitDefinitionBase = Nothing
                                            If Not allUnitDefinitions.TryGetValue(resolvedUnitType, ut) Then
                                                ut = _mdl.Units.GetUnit(resolvedUnitType)
                                            End If

                                            ' With an empty find value, Equal and NotEqual turn
                                            ' into emptiness tests, as for Double, and other
                                            ' operators are reported.
                                            If part.FirstFindValueAsString Is Nothing OrElse
                                                    part.FirstFindValueAsString.Length = 0 Then
                                                If op = NumericOperator.Equal Then
                                                    mvqi = New Belritro.Simplebim.Developer.Core.DataCube.Query.
                                                        MeasureValueQueryItem(
                                                        columnIdentities, NumericOperator.IsEmpty, Double.MinValue,
                                                        Nothing, 0.0, ut)
                                                ElseIf op = NumericOperator.NotEqual Then
                                                    mvqi = New Belritro.Simplebim.Developer.Core.DataCube.Query.
                                                        MeasureValueQueryItem(
                                                            columnIdentities, NumericOperator.IsNotEmpty, Double.MinValue,
                                                            Nothing, 0.0, ut)
                                                ElseIf shouldLogInvalidCriteria Then
                                                    Me.ReportAppError(
                                                        "Group was not created because the Numeric Value is missing",
                                                        part)
                                                End If
                                            Else
                                                ' A value that ParseNullableDouble rejects is
                                                ' reported, and mvqi stays Nothing.
                                                Dim dv As Double? = ParseNullableDouble(part.FirstFindValueAsString, Nothing)
                                                If dv Is Nothing Then
                                                    If shouldLogInvalidCriteria Then
                                                        Me.ReportAppError(
                                                            "Group was not created because the Numeric Value is missing",
                                                            part)
                                                    End If
                                                Else
                                                    mvqi = New Belritro.Simplebim.Developer.Core.DataCube.Query.
                                                        MeasureValueQueryItem(
                                                            columnIdentities, part.FindNumericOperatorResolved, dv.Value,
                                                            Nothing, 0.0, ut)
                                                End If
                                            End If
                                        End If
                                        If Not mvqi Is Nothing Then
                                            addedQueryItem = True
                                            _rowQuery.AddQueryItem(mvqi)
                                        End If
                                    Case ColumnType.Date
                                        Dim dateq As DateValueQueryItem = Nothing
                                        ' Date emptiness tests use DateOperator values, while
                                        ' value comparisons pass the part's numeric operator to
                                        ' DateValueQueryItem.
                                        Dim op As NumericOperator = part.FindNumericOperatorResolved
                                        If op = Belritro.Simplebim.Developer.Core.DataCube.Query.NumericOperator.NotSpecified _
                                        Then
                                            If shouldLogInvalidCriteria Then
                                                Me.ReportAppError(
                                                "Group was not created because the Numeric Operator is missing",
                                                part)
                                            End If
                                        ElseIf part.FirstFindValueAsString Is Nothing OrElse part.FirstFindValueAsString.Length = 0 Then
                                            If op = Belritro.Simplebim.Developer.Core.DataCube.Query.NumericOperator.
                                                Equal Then
                                                dateq = New Belritro.Simplebim.Developer.Core.DataCube.Query.
                                                    DateValueQueryItem(
                                                    columnIdentities, DateOperator.IsEmpty, DateTime.MinValue)
                                            ElseIf op = Belritro.Simplebim.Developer.Core.DataCube.Query.NumericOperator.
                                                NotEqual Then
                                                dateq = New Belritro.Simplebim.Developer.Core.DataCube.Query.
                                                    DateValueQueryItem(
                                                        columnIdentities, DateOperator.IsNotEmpty,
                                                        DateTime.MinValue)
                                            ElseIf shouldLogInvalidCriteria Then
                                                Me.ReportAppError(
                                                    "Group was not created because the Date value is missing", part)
                                            End If
                                        Else
                                            ' The compared date comes from part.FindValueDate and
                                            ' is not parsed here from FirstFindValueAsString.
                                            ' Nothing is reported as an invalid date.
                                            Dim dv As Date? = part.FindValueDate
                                            If dv Is Nothing Then
                                                If shouldLogInvalidCriteria Then
                                                    Me.ReportAppError(
                                                        "Group was not created because the Date value is invalid", part)
                                                End If
                                            Else
                                                dateq = New Belritro.Simplebim.Developer.Core.DataCube.Query.
                                                    DateValueQueryItem(
                                                        columnIdentities, op, part.FindValueDate.Value)
                                            End If
                                        End If
                                        If Not dateq Is Nothing Then
                                            addedQueryItem = True
                                            _rowQuery.AddQueryItem(dateq)
                                        End If
                                    Case ColumnType.DateTime
                                        Dim dt As Belritro.Simplebim.Developer.Core.DataCube.Query.DateTimeValueQueryItem =
                                            Nothing
                                        ' DateTime emptiness is expressed as NotExist for Equal
                                        ' and Exist for NotEqual, using DateTimeOperator values.
                                        Dim op As NumericOperator = part.FindNumericOperatorResolved
                                        If op = Belritro.Simplebim.Developer.Core.DataCube.Query.NumericOperator.NotSpecified _
                                        Then
                                            If shouldLogInvalidCriteria Then
                                                Me.ReportAppError(
                                                "Group was not created because the Numeric Operator is missing",
                                                part)
                                            End If
                                        ElseIf part.FirstFindValueAsString Is Nothing OrElse part.FirstFindValueAsString.Length = 0 Then
                                            If op = Belritro.Simplebim.Developer.Core.DataCube.Query.NumericOperator.
                                                Equal Then
                                                dt = New Belritro.Simplebim.Developer.Core.DataCube.Query.
                                                    DateTimeValueQueryItem(
                                                    columnIdentities, DateTimeOperator.NotExist, DateTime.MinValue)
                                            ElseIf op = Belritro.Simplebim.Developer.Core.DataCube.Query.NumericOperator.
                                                NotEqual Then
                                                dt = New Belritro.Simplebim.Developer.Core.DataCube.Query.
                                                    DateTimeValueQueryItem(
                                                        columnIdentities, DateTimeOperator.Exist, DateTime.MinValue
                                                        )
                                            ElseIf shouldLogInvalidCriteria Then
                                                Me.ReportAppError(
                                                    "Group was not created because the Date value is missing", part)
                                            End If
                                        Else
                                            ' The text is parsed through DateTimeValue, and only a
                                            ' value whose IsValid is True is used for the
                                            ' comparison.
                                            Dim dtv As New DateTimeValue(part.FirstFindValueAsString)
                                            If Not dtv.IsValid Then
                                                If shouldLogInvalidCriteria Then
                                                    Me.ReportAppError(
                                                        "Group was not created because the Date Time value is invalid",
                                                        part)
                                                End If
                                            Else
                                                dt = New Belritro.Simplebim.Developer.Core.DataCube.Query.
                                                    DateTimeValueQueryItem(
                                                        columnIdentities, op, dtv.Value)
                                            End If
                                        End If
                                        If Not dt Is Nothing Then
                                            addedQueryItem = True
                                            _rowQuery.AddQueryItem(dt)
                                        End If
                                    Case ColumnType.TimeOfDay
                                        Dim dateq As DateValueQueryItem = Nothing
                                        Dim timeq As TimeOfDayValueQueryItem = Nothing
                                        ' Time-of-day emptiness reuses DateValueQueryItem, while
                                        ' an actual value is compared through
                                        ' TimeOfDayValueQueryItem.
                                        Dim op As NumericOperator = part.FindNumericOperatorResolved
                                        If op = Belritro.Simplebim.Developer.Core.DataCube.Query.NumericOperator.NotSpecified _
                                        Then
                                            If shouldLogInvalidCriteria Then
                                                Me.ReportAppError(
                                                "Group was not created because the Numeric Operator is missing",
                                                part)
                                            End If
                                        ElseIf part.FirstFindValueAsString Is Nothing OrElse part.FirstFindValueAsString.Length = 0 Then
                                            If op = Belritro.Simplebim.Developer.Core.DataCube.Query.NumericOperator.
                                                Equal Then
                                                dateq = New Belritro.Simplebim.Developer.Core.DataCube.Query.
                                                    DateValueQueryItem(
                                                    columnIdentities, DateOperator.IsEmpty, DateTime.MinValue)
                                            ElseIf op = Belritro.Simplebim.Developer.Core.DataCube.Query.NumericOperator.
                                                NotEqual Then
                                                dateq = New Belritro.Simplebim.Developer.Core.DataCube.Query.
                                                    DateValueQueryItem(
                                                        columnIdentities, DateOperator.IsNotEmpty,
                                                        DateTime.MinValue)
                                            ElseIf shouldLogInvalidCriteria Then
                                                Me.ReportAppError(
                                                    "Group was not created because the Time of Day value is missing",
                                                    part)
                                            End If
                                        Else
                                            ' The text is parsed through TimeOfDayValue, and
                                            ' IsValid decides between reporting an error and
                                            ' building timeq.
                                            Dim dtv As New TimeOfDayValue(part.FirstFindValueAsString)
                                            If Not dtv.IsValid Then
                                                If shouldLogInvalidCriteria Then
                                                    Me.ReportAppError(
                                                        "Group was not created because the Time of Day value is invalid",
                                                        part)
                                                End If
                                            Else
                                                timeq = New Belritro.Simplebim.Developer.Core.DataCube.Query.
                                                    TimeOfDayValueQueryItem(
                                                        columnIdentities, op, dtv.Value)
                                            End If
                                        End If
                                        ' Either the emptiness item or timeq is added to the query here.
                                        If Not dateq Is Nothing Then
                                            addedQueryItem = True
                                            _rowQuery.AddQueryItem(dateq)
                                        End If
                                        If Not timeq Is Nothing Then
                                            addedQueryItem = True
                                            _rowQuery.AddQueryItem(timeq)
                                        End If
                                End Select
                            End If
                        End If
                    End If
                End If
                ' A part is accepted only when it produced a query, that query reports IsValid and
                ' an item was added. So a part's own query that is not IsValid also fails the
                ' group.
                If Not _rowQuery Is Nothing AndAlso _rowQuery.IsValid AndAlso
                    addedQueryItem Then
                    ' With a single part or a shared query, the query is the rule itself. With a
                    ' shared query, every accepted part sets Rule to the same object again.
                    If e.Parts.Count = 1 OrElse Not rowQuery Is Nothing Then
                        _rg.Rule = _rowQuery
                    Else
                        ' Parts of a multi-part group go into their And sub-branch, and the query
                        ' of a one-part group goes directly into the top-level branch.
                        If Not andBranch Is Nothing Then
                            andBranch.AddQueryItem(_rowQuery)
                        Else
                            _rowQueryBranch.AddQueryItem(_rowQuery)
                        End If
                    End If
                Else
                    ' The loop continues after a failure, so every failing part still gets its own
                    ' error reported before Nothing is returned.
                    _hasValidCriteria = True
                End If
            Next
        Next

        ' Any failed part discards the whole group; only fully valid definitions produce a group.
        If _hasValidCriteria Then
            Return Nothing
        Else
            ' Only a kept group is attached to the parent named in the definition.
            SetParentGroup(_rg, e.ParentGroup, String.Empty, mv.Model)
            ' When the acceptance step never set a rule, the branch becomes it. With no part
            ' groups at all, the rule is an empty Or branch and the group is still returned.
            If Not _rg.HasRule Then
                _rg.Rule = _rowQueryBranch
            End If
            Return _rg
        End If

    End Function

#End Region

End Class
