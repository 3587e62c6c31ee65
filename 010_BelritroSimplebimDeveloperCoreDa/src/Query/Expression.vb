' Compiles a bracketed-variable formula into per-table expressions for the Infragistics calc
' engine. Callers walk a state machine: ParseVariableInfos, then ResolveVariableDefinitions (which
' runs the earlier steps itself when needed), then ResolveVariables over the rows, then
' ResolveIgExpressionsByTable. Each step checks or advances _state and fills the collections the
' next one reads. ValidateExpression separately test-evaluates the formula with typed placeholder
' references. It uses _currentResultUnit, which is only set by ResolveIgExpressionsByTable.
Imports System.Text.RegularExpressions
Imports Infragistics.Win.CalcEngine
Imports Infragistics.Win.UltraWinCalcManager
Imports Belritro.Simplebim.Developer.Core.Units

Namespace Query
Public Class Expression

  Private _originalExpression As String
  Private _model As DataModel.Model
  Private _forcedResultUnit As UnitDefinitionBase
  ''' <summary>
  ''' Set by each pipeline step; later steps refuse to run or throw unless it holds the value the
  ''' previous step leaves.
  ''' </summary>
  Private _state As ExpressionState
  Private _variableInfos As ExpressionVariableInfoCollection
  Private _variableDefinitions As ExpressionVariableDefinitionCollection
  ''' <summary>
  ''' One dictionary per distinct table seen by ResolveVariables, mapping KeyOrName to the variable
  ''' that table supplies.
  ''' </summary>
  Private _tableVariables As Dictionary(Of DataModel.Table, Dictionary(Of String, ExpressionVariable))
  ''' <summary>
  ''' Filled by ResolveIgExpressionsByTable with the renamed expression for each table in
  ''' _tableVariables.
  ''' </summary>
  Private _tableParsedExpressions As Dictionary(Of DataModel.Table, String)
  Private _tableResultUnits As Dictionary(Of DataModel.Table, UnitDefinitionBase)

  ''' <summary>
  ''' Holds the unit of the last table handled by ResolveIgExpressionsByTable; stays Nothing until
  ''' that method runs.
  ''' </summary>
  Private _currentResultUnit As UnitDefinitionBase

  Private Shared ReadOnly RegPattern As Regex

  Shared Sub New()
    ' The non-greedy group stops at the first closing bracket, so "[A]+[B]" yields two matches
    ' rather than one spanning the whole text.
    RegPattern = New Regex("\[(.*?)\]")
  End Sub

  Public Sub New(expression As String, model As DataModel.Model)
    Me.New(expression, Nothing, model)
  End Sub

  Public Sub New(expression As String, resultUnit As UnitDefinitionBase, model As DataModel.Model)
    _variableInfos = New ExpressionVariableInfoCollection
    _variableDefinitions = New ExpressionVariableDefinitionCollection
    _tableVariables = New Dictionary(Of DataModel.Table, Dictionary(Of String, ExpressionVariable))
    _tableParsedExpressions = New Dictionary(Of DataModel.Table, String)
    _tableResultUnits = New Dictionary(Of DataModel.Table, UnitDefinitionBase)

    _originalExpression = expression
    _model = model
    _forcedResultUnit = resultUnit
    _state = ExpressionState.Empty

    ' Whitespace-only or Nothing text leaves the state Empty, and ParseVariableInfos then throws.
    If Not String.IsNullOrWhiteSpace(expression) Then
      _state = ExpressionState.Initialized
    End If
  End Sub

  Public ReadOnly Property State As ExpressionState
    Get
      Return _state
    End Get
  End Property

  Public ReadOnly Property OriginalExpression As String
    Get
      Return _originalExpression
    End Get
  End Property

  Public ReadOnly Property HasForcedResultUnit As Boolean
    Get
      Return _forcedResultUnit IsNot Nothing
    End Get
  End Property

  Public ReadOnly Property ForcedResultUnit As UnitDefinitionBase
    Get
      Return _forcedResultUnit
    End Get
  End Property

  Public ReadOnly Property VariableInfos As ExpressionVariableInfoCollection
    Get
      Return _variableInfos
    End Get
  End Property

  Public ReadOnly Property VariableDefinitions As ExpressionVariableDefinitionCollection
    Get
      Return _variableDefinitions
    End Get
  End Property

  Public Function ValidateSyntax() As OperationResultInfo
    ' Performs no checks; it only moves the state to the one ParseVariableInfos requires.
    _state = ExpressionState.SyntaxValidated
    Return New OperationResultInfo(OperationResult.OK)
  End Function

  Public Function ValidateExpression(allowedVariables As Dictionary(Of String, DataModel.Columns.ColumnType), requiredReturnValueType As ExpressionReturnValueType) As OperationResultInfo
    If String.IsNullOrWhiteSpace(OriginalExpression) Then
      Return New OperationResultInfo(OperationResult.Fail, "Empty Expression")
    End If

    Dim um = New UltraCalcManager


    'expression preprocessing
    Dim ep = PrepareExpression(OriginalExpression)
    ' Constant conversion uses _currentResultUnit, so the result depends on whether
    ' ResolveIgExpressionsByTable has run.
    ep = ExpressionConstant.ConvertConstants(ep, _currentResultUnit)

    Dim processedVariables As New HashSet(Of String)
    Dim ra = New Regex("\[(.*?)\]")
    Dim vmcol = ra.Matches(ep)

    Dim vkprefix As String = "Key"
    Dim vkix As Integer = 1
    ' Each distinct bracketed name becomes a typed placeholder. For "[W]*[H]+[W]", W becomes Key1
    ' and H becomes Key2. The first Replace rewrites every "[W]", so the second W match is skipped
    ' through processedVariables.
    For Each vm As Match In vmcol
      Dim vrm = vm.Value
      Dim vkc = vrm.Replace("[", String.Empty).Replace("]", String.Empty)
      Dim vk = vkc
      If Not processedVariables.Contains(vk) Then
        ' Returns on the first name missing from allowedVariables, so no evaluation happens.
        If Not allowedVariables.ContainsKey(vk) Then
          Return New OperationResultInfo(OperationResult.Fail, $"Variable {vkc} not found on datatable.")
        Else
          Dim vke As String = (vkprefix & vkix.ToString(Globalization.CultureInfo.InvariantCulture))
          ' The placeholder is registered with the value produced by the column type's Convert
          ' extension, so the engine evaluates it with a value of that column's type.
          Dim vty As String = allowedVariables(vk).Convert()
          um.NamedReferences.Add(vke, vty)

          processedVariables.Add(vk)
          vkix = vkix + 1
          ep = ep.Replace(vm.Value, "[" & vke & "]")
        End If
      End If
    Next

    Dim v As UltraCalcValue
    Try

      um.ReCalc(-1)
      v = um.Calculate(ep)

    Catch ex As Exception
      Return New OperationResultInfo(ex)
    End Try

    ' An error value (for example a bad function call) returns its message, or the value text when
    ' it is not an UltraCalcErrorValue.
    If v.IsError Then
      Dim msg As String
      Dim err = TryCast(v.GetResolvedValue, UltraCalcErrorValue)

      If err IsNot Nothing Then
        msg = err.Message
      Else
        msg = v.ToString
      End If

      Return New OperationResultInfo(OperationResult.Fail, msg)
    End If

    If ValidateType(v, requiredReturnValueType) Then
      Return New OperationResultInfo(OperationResult.OK)
    Else
      Return New OperationResultInfo(OperationResult.Fail, $"Expression does not evaluate as {TypeNameToString(requiredReturnValueType)}, but as: ""{CapType(v)}"".")
    End If
  End Function

  Public Function ParseVariableInfos() As OperationResultInfo
    Dim kPrefix As String = "Key"
    Dim kix As Integer = 1

    ' Initialized is promoted automatically. Any later state, including InfoParsed from an earlier
    ' call, throws below.
    If _state = ExpressionState.Initialized Then
      ValidateSyntax()
    End If

    If _state <> ExpressionState.SyntaxValidated Then
      Throw New InvalidOperationException("The validation state of the expression is not correct for this method.")
    End If

    _variableInfos.Clear()

    Dim ra = New Regex("\[(.*?)\]")
    Dim vcol = ra.Matches(_originalExpression)

    ' The counter advances for every match, repeated names included, whether or not TryAdd keeps
    ' the info. Thus "[A]+[A]+[B]" hands Key3 to B.
    For Each v As Match In vcol
      Dim vk = v.Value.Replace("[", String.Empty).Replace("]", String.Empty)
      Dim vname As String
      Dim nameMatches = RegPattern.Matches(vk)
      If nameMatches.Count > 0 Then
        vname = nameMatches(0).ToString().Replace("", String.Empty).Replace("", String.Empty)
        vk = StripSquareBrackets(vk)
      Else
        vname = Nothing
      End If
      Dim i = New ExpressionVariableInfo(vk, kPrefix & kix.ToString(Globalization.CultureInfo.InvariantCulture), vname)
      kix += 1
      _variableInfos.TryAdd(i)
    Next

    _state = ExpressionState.InfoParsed
    Return New OperationResultInfo(OperationResult.OK)
  End Function

  ''' <summary>
  ''' Resolves how a data expression should be completed.
  ''' Updates system variable names with final model column names, and resolves with this the data table which the variable belongs to.  
  ''' </summary>
  Public Function ResolveVariableDefinitions() As OperationResultInfo
    ' Receives each resolved definition through the ByRef argument of TryGetVariableDefinition.
    Dim vd As ExpressionVariableDefinition = Nothing

    ' Runs the parsing step itself so callers can start here. An Empty expression falls through to
    ' the state failure below.
    If _state = ExpressionState.Initialized OrElse _state = ExpressionState.SyntaxValidated Then
      Dim vir = ParseVariableInfos()
      If vir.Result <> OperationResult.OK Then Return vir
    End If


    If _state <> ExpressionState.InfoParsed Then
      Return New OperationResultInfo(OperationResult.Fail, $"The expression is in  {_state.ToString} state.")
    End If

    ' Each info must resolve against the model cube, using the forced unit when one was given. The
    ' first failure marks the state and stops, leaving the definitions added so far in place.
    For Each info As ExpressionVariableInfo In _variableInfos
      If info.TryGetVariableDefinition(_model.Cube, ForcedResultUnit, vd) Then
        _variableDefinitions.TryAdd(vd)
      Else
        _state = ExpressionState.ResolvingDefinitionsFailed
        Return New OperationResultInfo(OperationResult.Fail, $"Variable ""{info.KeyOrName}"" definition could not be resolved from the model")
      End If
    Next

    _state = ExpressionState.DefinitionsResolved
    Return New OperationResultInfo(OperationResult.OK)
  End Function

  Public Function ResolveVariables(rows As IEnumerable(Of DataModel.Row)) As OperationResultInfo
    If _state <> ExpressionState.DefinitionsResolved Then
      Return New OperationResultInfo(OperationResult.Fail, $"The expression is in  {_state.ToString} state.")
    End If
    _tableVariables.Clear()
    Dim v As ExpressionVariable = Nothing
    Dim processedTables As HashSet(Of DataModel.Table) = New HashSet(Of DataModel.Table)
    ' Only the first row of each table matters; later rows of the same table are skipped. An empty
    ' sequence still reaches VariablesResolved with no tables.
    For Each dr As DataModel.Row In rows
      If processedTables.Contains(dr.Table) Then Continue For
      processedTables.Add(dr.Table)
      Dim tvs = New Dictionary(Of String, ExpressionVariable)
      _tableVariables.Add(dr.Table, tvs)
      For Each ev As ExpressionVariableDefinition In VariableDefinitions
        If ev.TryGetVariable(dr.Table, v) Then
          ' Dictionary.Add throws if two definitions share a KeyOrName. Definitions that yield no
          ' variable for this table are simply left out.
          tvs.Add(ev.KeyOrName, v)
        End If
      Next
    Next
    _state = ExpressionState.VariablesResolved
    Return New OperationResultInfo(OperationResult.OK)
  End Function

  Public Function ResolveIgExpressionsByTable() As OperationResultInfo
    _tableResultUnits.Clear()
    _tableParsedExpressions.Clear()

    ' Has no state check; it works from whatever ResolveVariables last stored, and clears earlier
    ' results first.
    For Each _tr In _tableVariables
      Dim ru As UnitDefinitionBase = Nothing
      ' A forced unit wins. Otherwise the first variable reporting a result unit decides, and the
      ' unit stays Nothing when none does.
      If HasForcedResultUnit Then
        ru = ForcedResultUnit
      Else
        For Each v In _tr.Value
          If v.Value.HasResultUnit Then
            ru = v.Value.ResultUnit
            Exit For
          End If
        Next
      End If
      _tableResultUnits.Add(_tr.Key, ru)
      _currentResultUnit = ru
      ' Constants are converted against this table's unit before the expression is prepared and
      ' variables are renamed.
      Dim pe = ExpressionConstant.ConvertConstants(_originalExpression, _currentResultUnit)

      pe = PrepareExpression(pe)

      Dim tableValues = _tableVariables(_tr.Key).Values
      ' Only infos whose key this table actually resolved are renamed. Brackets for unresolved
      ' variables keep their original text.
      pe = UpdateVariableNames(pe, _variableInfos.Where(Function(info) tableValues.Any(Function(v) v.KeyOrName = info.KeyOrName)))

      _tableParsedExpressions.Add(_tr.Key, pe)
    Next

    Return New OperationResultInfo(OperationResult.OK)
  End Function

  Private Function UpdateVariableNames(ByVal ue As String, ByVal vs As IEnumerable(Of ExpressionVariableInfo)) As String
    For Each ev As ExpressionVariableInfo In vs
      ' For an info whose KeyOrName is "W" and whose alias is "A", "[W]*2" becomes "[A]*2". Only
      ' whole bracketed tokens are replaced.
      ue = ue.Replace("[" & ev.KeyOrName & "]", "[" & ev.VariableAlias & "]")
    Next
    Return ue
  End Function

  Public Function TryGetVariable(table As DataModel.Table, keyOrName As String, ByRef var As ExpressionVariable) As Boolean
    Dim r As Boolean

    Dim variables As Dictionary(Of String, ExpressionVariable) = Nothing
    r = _tableVariables.TryGetValue(table, variables)

    ' A table that ResolveVariables never saw gives False without touching var.
    If Not r Then Return False

    Return variables.TryGetValue(keyOrName, var)
  End Function

  ''' <summary>
  ''' Gives False for tables not handled by ResolveIgExpressionsByTable. A True result can still
  ''' carry Nothing when no unit was found.
  ''' </summary>
  Public Function TryGetTableResultUnit(table As DataModel.Table, ByRef resultUnit As UnitDefinitionBase) As Boolean
    Return _tableResultUnits.TryGetValue(table, resultUnit)
  End Function

  ''' <summary>
  ''' Gets the expression for a table.
  ''' </summary>
  Friend Function TryGetTableExpression(table As DataModel.Table, ByRef ue As String) As Boolean
    Return _tableParsedExpressions.TryGetValue(table, ue)
  End Function


  Private Function StripSquareBrackets(ByVal s As String) As String
    Return RegPattern.Replace(s, String.Empty)
  End Function

  Private Function PrepareExpression(ByVal s As String) As String
    ' Runs the decimal-separator step first, before the text reaches the calc engine.
    s = ConvertDecimalSeparator(s)
    s = s.Replace("", "")
    Return s
  End Function

  Private Function ConvertDecimalSeparator(ByVal s As String) As String
    Dim separator As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
    If separator <> "" Then
      Dim pattern As String = String.Format("", separator)
      s = Regex.Replace(s, pattern, "")
    End If
    Return s
  End Function

  Private Function ValidateType(v As UltraCalcValue, trv As ExpressionReturnValueType) As Boolean
    Select Case trv
      Case ExpressionReturnValueType.NotDefined
        Return True
      Case ExpressionReturnValueType.Boolean
        Return v.IsBoolean()
      Case ExpressionReturnValueType.DateTime
        Return v.IsDateTime()
      ' Any value that is not boolean, date or string counts as a number. Error values never get
      ' here because ValidateExpression returns on them first.
      Case ExpressionReturnValueType.Number
        If v.IsBoolean() OrElse v.IsDateTime() Then
          Return False
        Else
          Return Not v.IsString()
        End If
      Case ExpressionReturnValueType.String
        Return v.IsString()
    End Select

    ' Reached only for enum values not listed above, so unknown return types fail validation.
    Return False
  End Function


  ''' <summary>
  ''' Supplies the actual-type text for the mismatch message. Double and Integer values both report
  ''' Number, and anything else reports "Unknown type".
  ''' </summary>
  Private Function CapType(v As UltraCalcValue) As String
    Dim r As String

    If v.IsBoolean() Then
      r = TypeNameToString(ExpressionReturnValueType.Boolean)
    ElseIf v.IsDateTime() Then
      r = TypeNameToString(ExpressionReturnValueType.DateTime)
    ElseIf v.IsString() Then
      r = TypeNameToString(ExpressionReturnValueType.String)
    ElseIf TypeOf v.Value Is Double Then
      r = TypeNameToString(ExpressionReturnValueType.Number)
    ElseIf TypeOf v.Value Is Integer Then
      'case: integer 
      r = TypeNameToString(ExpressionReturnValueType.Number)
    Else
      r = "Unknown type"
    End If

    Return r
  End Function

  ''' <summary>
  ''' Maps the return-type enum to the display words used in validation messages.
  ''' </summary>
  Private Function TypeNameToString(a As ExpressionReturnValueType) As String
    Dim r As String
    Select Case a
      Case ExpressionReturnValueType.NotDefined
        r = "NotDefined"
      Case ExpressionReturnValueType.Boolean
        r = "Boolean"
      Case ExpressionReturnValueType.DateTime
        r = "DateTime"
      Case ExpressionReturnValueType.Number
        r = "Number"
      Case ExpressionReturnValueType.String
        r = "String"
      Case Else
        r = "Unknown type"
    End Select

    Return r
  End Function

End Class

End Namespace
