' Evaluates calc-engine formulas against data-model rows, either to keep the rows whose result is
' boolean True or to compute one result per row. Public entry points collect candidate rows and
' hand them to GetMatchingRows or GetRowResults. Those build an Expression through
' TryGetExpressionVariableDefinitions, bind its variables to the rows and then evaluate each row
' with a single shared UltraCalcManager. GetExpressionRowResult loads the row's variable values as
' named references, and the private GetExpressionResult runs the table's formula and converts the
' calc value into a cell value. Caught exceptions become error results in the list behind
' LastRunResults, and callers get an empty result instead of an exception.
Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Units
Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace Query
    Public Class ExpressionEngine

#Region "Shared"

#Region "Fields"

        ''' <summary>
        ''' Matches a run of '&gt;' characters, then letters or digits, then a run of '&lt;'
        ''' characters; GetCleanSimpleMatch removes such segments.
        ''' </summary>
        Private Shared ReadOnly mRXVarRemove As Regex = New Regex("[>]+[a-zA-Z0-9]+[<]+")

#End Region

#Region "Methods"

        ''' <summary>
        ''' Scans the expression for variable markers and gives each one a generated name of the
        ''' form prefix plus running number. The result is built from a HashSet, so whether a
        ''' repeated marker is kept twice depends on ExpressionVariableInfo's equality.
        ''' </summary>
        Friend Shared Function GetExpressionVariablesInfo(ByVal expression As String) As List(Of ExpressionVariableInfo)
            Dim count As Integer = 1
            Dim expressionVars As New HashSet(Of ExpressionVariableInfo)
            ' A match needs at least two '<', at least one '>', letters or digits, then at least
            ' two '>'; for example "<<>Abc1>>" matches, while "<<Abc1>>" does not because it lacks
            ' the '>' before the letters.
            For Each match As Capture In (New Regex("[<][<]+[>]+[a-zA-Z0-9]+[>]+[>]+")).Matches(expression)
                ' Strips every angle bracket, so "<<>Abc1>>" yields the key "Abc1".
                Dim keyValue As String = match.Value.Replace("<", String.Empty).Replace(">", String.Empty)
                ' Get alias to be displayed in the expression text box
                Dim matchAlias As MatchCollection = mRXVarRemove.Matches(keyValue)
                Dim displayAlias As String = Nothing
                If matchAlias.Count > 0 Then
                    displayAlias = matchAlias(0).ToString.Replace(">", "").Replace("<", "")
                    keyValue = GetCleanSimpleMatch(keyValue)
                End If
                ' The counter advances on every match, including a repeated marker, so the third
                ' match is named "Key3" even if an earlier one was dropped as a duplicate.
                Dim name As String = $"{GetExpressionVariableName()}{count.ToString(CultureInfo.InvariantCulture)}"
                count += 1
                Dim varInfo As New ExpressionVariableInfo(keyValue, name, displayAlias)
                If Not expressionVars.Contains(varInfo) Then
                    expressionVars.Add(varInfo)
                End If
            Next
            Return New List(Of ExpressionVariableInfo)(expressionVars.AsEnumerable())
        End Function

        ''' <summary>
        ''' The prefix of the variable aliases, as Expression.ParseVariableInfos names them.
        ''' </summary>
        Private Shared Function GetExpressionVariableName() As String
            Return "Key"
        End Function

        ''' <summary>
        ''' Removes every '&gt;'+alphanumeric+'&lt;' segment from the whole string, leaving the rest
        ''' unchanged.
        ''' </summary>
        Friend Shared Function GetCleanSimpleMatch(ByVal expression As String) As String
            Return mRXVarRemove.Replace(expression, String.Empty)
        End Function

#End Region

#End Region

#Region "Properties"

        ''' <summary>
        ''' Wraps the live list rather than copying it, so a later run changes what an earlier
        ''' caller's collection shows.
        ''' </summary>
        Public ReadOnly Property LastRunResults As ReadOnlyCollection(Of IExpressionResult)
            Get
                Return New ReadOnlyCollection(Of IExpressionResult)(mLastRunResults)
            End Get
        End Property

#End Region

#Region "Fields"

        ''' <summary>
        ''' Holds the per-row results of the last matching run together with any logged exceptions.
        ''' GetMatchingRows(String, IEnumerable, Model) clears it. TryGetMatchValue and LogException
        ''' append to it.
        ''' </summary>
        Private ReadOnly mLastRunResults As List(Of IExpressionResult)

#End Region

#Region "Ctors"

        Public Sub New()
            mLastRunResults = New List(Of IExpressionResult)
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Uses as candidates only the filtered-in rows of filtered-in tables, then maps the
        ''' matching model rows back to row views through the model view.
        ''' </summary>
        Public Function GetMatchingFilteredInRowViews(expression As String, modelView As DataModelView.ModelView) As DataModelView.RowViewCollection
            Try
                If String.IsNullOrWhiteSpace(expression) Then
                    Return New DataModelView.RowViewCollection()
                End If

                Dim candidates As New List(Of Row)

                ' Collects the underlying model rows, because the matching core works on Row
                ' objects rather than views.
                For Each table As DataModelView.TableView In modelView.FilteredInTables
                    For Each rowView As DataModelView.RowView In table.FilteredInRows
                        candidates.Add(rowView.ModelRow)
                    Next
                Next

                Dim matchingModelRows As RowCollection =
                    GetMatchingRows(expression, candidates, modelView.Model)

                Return modelView.GetFilteredInRowCollection(matchingModelRows)
            Catch ex As Exception
                ' Records the exception in LastRunResults; the caller only sees an empty
                ' collection.
                LogException(ex)
                Return New DataModelView.RowViewCollection()
            End Try
        End Function

        ''' <summary>
        ''' Same flow as GetMatchingFilteredInRowViews, but with the in-scope tables and rows and
        ''' the in-scope mapping back to views.
        ''' </summary>
        Public Function GetMatchingInScopeRowViews(expression As String, modelView As DataModelView.ModelView) As DataModelView.RowViewCollection
            Try
                If String.IsNullOrWhiteSpace(expression) Then
                    Return New DataModelView.RowViewCollection()
                End If

                Dim candidates As New List(Of Row)

                For Each table As DataModelView.TableView In modelView.InScopeTables
                    For Each rowView As DataModelView.RowView In table.InScopeRows
                        candidates.Add(rowView.ModelRow)
                    Next
                Next

                Dim matchingModelRows As RowCollection =
                    GetMatchingRows(expression, candidates, modelView.Model)

                Return modelView.GetInScopeRowCollection(matchingModelRows)
            Catch ex As Exception
                LogException(ex)
                Return New DataModelView.RowViewCollection()
            End Try
        End Function

        ''' <summary>
        ''' Uses every row of every table in the model as a candidate.
        ''' </summary>
        Public Function GetMatchingRows(expression As String, model As Model) As RowCollection
            Try
                If String.IsNullOrWhiteSpace(expression) Then
                    Return New RowCollection()
                End If

                Dim candidates As New List(Of Row)

                For Each table As Table In model.Tables
                    For Each candidate As Row In table.Rows
                        candidates.Add(candidate)
                    Next
                Next

                Return GetMatchingRows(expression, candidates, model)
            Catch ex As Exception
                LogException(ex)
                Return New RowCollection()
            End Try
        End Function

        ''' <summary>
        ''' Core matching routine. It keeps a row only when its table has a table expression and
        ''' that expression evaluates to boolean True for the row. If the syntax check or variable
        ''' resolution fails, the OperationResultInfo is discarded and an empty collection is
        ''' returned.
        ''' </summary>
        Public Function GetMatchingRows(dcExpression As String, candidateRows As IEnumerable(Of Row), model As Model) As RowCollection
            Try
                If String.IsNullOrWhiteSpace(dcExpression) Then
                    Return New RowCollection()
                End If

                ' Cleared here so that LastRunResults reflects only this run; IsMatchingRow also
                ' clears it, because it calls this method.
                mLastRunResults.Clear()
                Dim tableKey As String = Nothing
                Dim result As New RowCollection()
                Dim expression As Expression = Nothing

                ' Try to work out variable definitions
                Dim opr As OperationResultInfo = TryGetExpressionVariableDefinitions(dcExpression, model, Nothing, expression)

                ' The Expression is assigned only on success, so it must not be used on any other
                ' path.
                If opr.Result = OperationResult.Success Then
                    ' Update variables' cube table index
                    expression.ResolveVariables(candidateRows)
                    expression.ResolveIgExpressionsByTable()
                    ' A single calc manager is reused for all rows; the private
                    ' GetExpressionResult clears its named references before each row, so values
                    ' from one row don't carry over to the next.
                    Dim calcManager As New Infragistics.Win.UltraWinCalcManager.UltraCalcManager()
                    For Each row As Row In candidateRows
                        ' TryGetTableExpression fills tableKey for the row's table; rows of tables
                        ' without an expression are skipped without being evaluated.
                        If expression.TryGetTableExpression(row.Table, tableKey) AndAlso
                        TryGetMatchValue(row, tableKey, expression, calcManager) Then
                            result.Add(row)
                        End If
                    Next
                End If

                Return result

            Catch ex As Exception
                LogException(ex)
                Return New RowCollection()
            End Try
        End Function

        ''' <summary>
        ''' Runs the full matching pipeline on a one-element array, so it also replaces the contents
        ''' of LastRunResults.
        ''' </summary>
        Public Function IsMatchingRow(dcExpression As String, candidateRow As Row, model As Model) As Boolean
            Try
                Dim match As Boolean = False

                Dim candidateRows() As Row = {candidateRow}

                ' True only if the single candidate survived the filter; a non-boolean, False or
                ' error result gives False.
                match = GetMatchingRows(dcExpression, candidateRows, model).Count = 1

                Return match
            Catch ex As Exception
                LogException(ex)
                Return False
            End Try
        End Function

        Public Function IsMatchingRowView(dcExpression As String, rowView As DataModelView.RowView, model As Model) As Boolean
            Return IsMatchingRow(dcExpression, rowView.ModelRow, model)
        End Function

        ''' <summary>
        ''' Evaluates the expression for each row and returns every result, errors included, instead
        ''' of filtering. resultUnit is given to the Expression so that numeric results can carry a
        ''' unit. Unlike matching, this neither clears nor fills LastRunResults except when an
        ''' exception is logged.
        ''' </summary>
        Public Function GetRowResults(rows As IEnumerable(Of Row), dcExpression As String, model As Model, resultUnit As UnitDefinitionBase) As HashSet(Of RowResult)
            Try
                If String.IsNullOrWhiteSpace(dcExpression) Then
                    Return New HashSet(Of RowResult)()
                End If

                Dim rowResults As New HashSet(Of RowResult)()
                Dim rowResult As RowResult = Nothing

                Dim expression As Expression = Nothing
                Dim tableKey As String = Nothing

                ' Try to work out variable definitions
                Dim opr As OperationResultInfo = TryGetExpressionVariableDefinitions(dcExpression, model, resultUnit, expression)

                ' Tracks the KeyValue of each row already seen; a later row with the same KeyValue
                ' is skipped, so only the first row per key is evaluated.
                Dim processedRows As New HashSet(Of Integer)

                If opr.Result = OperationResult.Success Then
                    ' Update variables' cube table index
                    expression.ResolveVariables(rows)
                    expression.ResolveIgExpressionsByTable()
                    Dim calcManager As New Infragistics.Win.UltraWinCalcManager.UltraCalcManager()
                    For Each row As Row In rows
                        If Not processedRows.Contains(row.KeyValue) Then
                            processedRows.Add(row.KeyValue)
                            ' Rows whose table has no table expression produce no RowResult at
                            ' all.
                            If expression.TryGetTableExpression(row.Table, tableKey) Then
                                rowResult = GetExpressionRowResult(tableKey, expression, calcManager, row)
                                rowResults.Add(rowResult)
                            End If
                        End If
                    Next
                End If

                Return rowResults

            Catch ex As Exception
                LogException(ex)
                Return New HashSet(Of RowResult)()
            End Try
        End Function

        ''' <summary>
        ''' Returns the definitions of the variables found in the text, keyed by KeyOrName, and
        ''' omits any variable whose definition cannot be resolved against the cube.
        ''' </summary>
        Public Function GetVariableDefinitions(expression As String, cube As Cube) As Dictionary(Of String, ExpressionVariableDefinition)
            Try
                If String.IsNullOrWhiteSpace(expression) Then
                    Return New Dictionary(Of String, ExpressionVariableDefinition)()
                End If

                Dim varInfos As List(Of ExpressionVariableInfo) = GetExpressionVariablesInfo(expression)
                Dim res As New Dictionary(Of String, ExpressionVariableDefinition)()
                Dim varDef As ExpressionVariableDefinition = Nothing
                For Each varInfo As ExpressionVariableInfo In varInfos
                    If varInfo.TryGetVariableDefinition(cube, Nothing, varDef) Then
                        ' Dictionary.Add throws on a repeated KeyOrName; the catch below then logs
                        ' the exception and returns an empty dictionary.
                        res.Add(varInfo.KeyOrName, varDef)
                    End If
                Next
                Return res
            Catch ex As Exception
                LogException(ex)
                Return New Dictionary(Of String, ExpressionVariableDefinition)()
            End Try
        End Function

        Public Function GetExpressionResult(expression As String, variables As IEnumerable(Of ExpressionValue)) As ExpressionResult
            Return GetExpressionResult(expression, variables, Nothing)
        End Function

        ''' <summary>
        ''' Creates a new calc manager for each call. An exception comes back as the logged error
        ''' result instead of being thrown.
        ''' </summary>
        Public Function GetExpressionResult(expression As String, variables As IEnumerable(Of ExpressionValue), resultUnit As UnitDefinitionBase) As ExpressionResult
            Try
                Dim calcManager As New Infragistics.Win.UltraWinCalcManager.UltraCalcManager()
                Return GetExpressionResult(expression, variables, resultUnit, calcManager)
            Catch ex As Exception
                Return LogException(ex)
            End Try
        End Function

        Private Function ReplaceAliases(expression As String, varInfos As List(Of ExpressionVariableInfo)) As String
            For Each expressionVar As ExpressionVariableInfo In varInfos
                expression = expression.Replace("<<" + expressionVar.KeyOrName + ">>", "<<" + expressionVar.VariableAlias + ">>")
            Next
            Return expression
        End Function

        ''' <summary>
        ''' Turns an exception into an error ExpressionResult and appends it to LastRunResults;
        ''' methods that return collections discard the returned value.
        ''' </summary>
        Private Function LogException(ex As Exception) As ExpressionResult
            Dim result As New ExpressionResult
            result.SetError(ex)
            mLastRunResults.Add(result)
            Return result
        End Function

        Private Function GetExpressionResult(expression As String,
                                             variables As IEnumerable(Of ExpressionValue),
                                             resultUnit As UnitDefinitionBase,
                                             calcManager As Infragistics.Win.UltraWinCalcManager.UltraCalcManager) As ExpressionResult
            Dim val As Infragistics.Win.CalcEngine.UltraCalcValue = Nothing
            Dim result As ExpressionResult = New ExpressionResult
            ' Each variable becomes a named reference with the variable's name and value, so the
            ' formula refers to variables by name.
            calcManager.NamedReferences.Clear()
            For Each kVariable As ExpressionValue In variables
                Dim namedReference As New Infragistics.Win.UltraWinCalcManager.NamedReference(kVariable.Name, kVariable.Value)
                calcManager.NamedReferences.Add(namedReference)
            Next
            ' Runs after the references are replaced and before the formula is calculated.
            calcManager.ReCalc(-1)

            Dim calculateExceptionFound As Boolean = False
            Dim calcException As Exception = Nothing

            ' A calculation exception, for example from bad syntax, is kept and turned into an
            ' error result rather than thrown.
            Try
                ' doing the calculations
                val = calcManager.Calculate(expression)
            Catch ex As Exception
                ' Something went wrong with the calculation, possibly due to wrong
                ' syntax or inaccessible resources
                calculateExceptionFound = True
                calcException = ex
            End Try

            If calculateExceptionFound Then
                result.SetError(calcException)
            ElseIf val.IsError OrElse val.IsNull Then
                Dim errorVal As Infragistics.Win.CalcEngine.UltraCalcErrorValue = TryCast(val.Value, Infragistics.Win.CalcEngine.UltraCalcErrorValue)
                Dim errorMessage As String = $"The result of the calculation is an error or is nothing. The error means that an invalid calculation is maybe being made  (number/0  for instance) or that the syntax in incorrect. {vbCrLf} Error: {errorVal?.Message}"
                result.SetError(errorMessage)
            ElseIf val.IsBoolean Then
                result.SetValue(New DataModel.CellValues.BooleanValue(val.ToBoolean()), Nothing)
            ElseIf val.IsDateTime Then
                result.SetValue(New DataModel.CellValues.DateTimeValue(val.ToDateTime()), Nothing)
            ElseIf val.IsString Then
                result.SetValue(New DataModel.CellValues.StringValue(val.ToString), Nothing)
            ElseIf TypeOf (val.Value) Is Double Then
                If resultUnit Is Nothing Then
                    result.SetValue(New DataModel.CellValues.DoubleValue(CType(val.Value, Double)), Nothing)
                Else
                    result.SetValue(New DataModel.CellValues.MeasureValue(CType(val.Value, Double)), resultUnit)
                End If
            ElseIf TypeOf (val.Value) Is Integer Then
                result.SetValue(New DataModel.CellValues.IntegerValue(CType(val.Value, Integer)), Nothing)
            Else
                ' Any other runtime type is reported by its full type name as an error.
                Dim typeName As Type = val.Value.GetType
                Dim message As String = $"The value's type : {typeName.FullName} is not handled by the engine. Syntax may be incorrect or result calculated may be unrecognized."
                result.SetError(message)
            End If

            Return result

        End Function

        ''' <summary>
        ''' Runs three steps in order (syntax check, variable parsing, definition resolution), each
        ''' only if the previous one succeeded.
        ''' </summary>
        Private Function TryGetExpressionVariableDefinitions(ByVal dcExpression As String,
                                                             ByVal model As Model,
                                                             ByVal resultUnit As UnitDefinitionBase,
                                                             ByRef expression As Expression) As OperationResultInfo
            ' Try to work out variable definitions
            Dim calcExpression As Expression = New Expression(dcExpression, resultUnit, model)
            Dim opResult As OperationResultInfo = calcExpression.ValidateSyntax()
            If opResult.Result = OperationResult.Success Then
                opResult = calcExpression.ParseVariableInfos
                If opResult.Result = OperationResult.Success Then
                    opResult = calcExpression.ResolveVariableDefinitions()
                    If opResult.Result = OperationResult.Success Then
                        ' The ByRef expression is set only here, so on failure it keeps the
                        ' caller's value and the first failing OperationResultInfo is returned.
                        expression = calcExpression
                        Return New OperationResultInfo(OperationResult.Success)
                    End If
                End If
            End If
            Return opResult
        End Function

        ''' <summary>
        ''' Evaluates one row and records its RowResult in LastRunResults.
        ''' </summary>
        Private Function TryGetMatchValue(row As Row,
                                          tableKey As String,
                                          expression As Expression,
                                          calcManager As Infragistics.Win.UltraWinCalcManager.UltraCalcManager) As Boolean
            Dim eva As RowResult = GetExpressionRowResult(tableKey, expression, calcManager, row)
            mLastRunResults.Add(eva)
            ' Only a non-error BooleanValue counts; a numeric or string result is treated as no
            ' match.
            Return If(eva.IsError,
               False,
               If(TypeOf (eva.Value) Is DataModel.CellValues.BooleanValue,
                  CType(eva.Value, DataModel.CellValues.BooleanValue).Value,
                  False))
        End Function

        ''' <summary>
        ''' Gathers the row's variable values and evaluates tableKey as the calc formula for the
        ''' row's table.
        ''' </summary>
        Private Function GetExpressionRowResult(tableKey As String, expression As Expression,
                                                calcManager As Infragistics.Win.UltraWinCalcManager.UltraCalcManager, row As Row) As RowResult
            Dim eva As RowResult
            Dim expVar As ExpressionVariable = Nothing
            Dim cellValue As DataModel.CellValueBase = Nothing
            Dim unit As UnitDefinitionBase = Nothing
            Dim resUnit As UnitDefinitionBase = Nothing
            eva = New RowResult(row)
            ' Need to get every variables on the row
            Dim evaVariableValues As New List(Of ExpressionValue)
            ' The table's result unit takes precedence; if there is none, the first variable that
            ' yields a value and has a non-Nothing ResultUnit supplies it.
            expression.TryGetTableResultUnit(eva.Row.Table, unit)
            For Each expVarDef As ExpressionVariableDefinition In expression.VariableDefinitions
                If expression.TryGetVariable(eva.Row.Table, expVarDef.KeyOrName, expVar) Then
                    If expVar.TryGetValue(eva.Row, cellValue) Then
                        ' A variable that exists for the table but has no value on this row is
                        ' left out of the named references.
                        If unit Is Nothing Then
                            unit = expVar.ResultUnit
                        End If
                        If expVar.HasResultUnit Then
                            resUnit = expVar.ResultUnit
                        Else
                            resUnit = Nothing
                        End If
                        ' Registered under VariableAlias, the name that the formula uses; the
                        ' result unit is passed only when the variable declares one.
                        evaVariableValues.Add(New ExpressionValue(expVarDef.VariableAlias, cellValue, expVar.ColumnUnit, resUnit))
                    End If
                Else
                    ' If a variable is missing for the row's table, the row's result is an error
                    ' built from the variable key and table name, and the formula is not
                    ' evaluated.
                    eva.SetError(String.Format(Managers.ResourceManager.GetResourceKeyString(2295), expVarDef.KeyOrName, row.Table.Name))
                    Return eva
                End If
            Next
            ' The row result wraps the ExpressionResult, including any calculation error.
            eva.Result = GetExpressionResult(tableKey, evaVariableValues, unit, calcManager)
            Return eva
        End Function

#End Region

    End Class
End Namespace
