' Computes a replacement text for one cell value under a chosen replace mode, reusing the row
' query's search text and case sensitivity as the cell search settings. Both constructors hand the
' table, rows and column identities to the base class and then call Init, which fixes all settings
' once. TryGetNewCellValue reads those settings and reports through its return value whether it
' produced a new value. StringReplacer supplies the culture-aware, optionally case-insensitive
' replace-all used by the Anywhere mode.
Imports System.Text
Imports System.Text.RegularExpressions
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Query

Namespace Commands
Public NotInheritable Class ReplaceCellValuesString
  Inherits ReplaceCellValuesBase

  ''' <summary>
  ''' Set only by Init and exposed through read-only properties, so the settings stay fixed for the
  ''' command's lifetime.
  ''' </summary>
  Private _rowQueryOperator As StringOperator
  Private _rowQueryCaseSensitive As Boolean
  Private _rowQuerySearchValue As String
  Private _cellSearchValue As String
  Private _cellReplaceOperator As ReplaceCellValueStringOperator
  Private _cellReplaceCaseSensitive As Boolean
  Private _cellReplaceValue As String
  Private _trimWhitespaceFromResult As Boolean

  ''' <summary>
  ''' Passes only the row query column to the base class.
  ''' </summary>
  Sub New(table As Table,
          rows As IEnumerable(Of Row),
          rowQueryColumnIdentity As IdentityBase,
          rowQueryOperator As StringOperator,
          rowQueryCaseSensitive As Boolean,
          rowQuerySearchValue As String,
          cellReplaceOperator As ReplaceCellValueStringOperator,
          cellReplaceValue As String,
          trimWhitespaceFromResult As Boolean)
    MyBase.New(table, rows, rowQueryColumnIdentity)
    Init(rowQueryOperator, rowQueryCaseSensitive, rowQuerySearchValue, cellReplaceOperator, cellReplaceValue, trimWhitespaceFromResult)
  End Sub

  ''' <summary>
  ''' Also passes a separate column for the replacement to the base class.
  ''' </summary>
  Sub New(table As Table,
          rows As IEnumerable(Of Row),
          rowQueryColumnIdentity As IdentityBase,
          cellReplaceColumnIdentity As IdentityBase,
          rowQueryOperator As StringOperator,
          rowQueryCaseSensitive As Boolean,
          rowQuerySearchValue As String,
          cellReplaceOperator As ReplaceCellValueStringOperator,
          cellReplaceValue As String,
          trimWhitespaceFromResult As Boolean)
    MyBase.New(table, rows, rowQueryColumnIdentity, cellReplaceColumnIdentity)
    Init(rowQueryOperator, rowQueryCaseSensitive, rowQuerySearchValue, cellReplaceOperator, cellReplaceValue, trimWhitespaceFromResult)
  End Sub

  Private Sub Init(queryOperator As StringOperator,
          queryCaseSensitive As Boolean,
          querySearchValue As String,
          replaceOperator As ReplaceCellValueStringOperator,
          replaceValue As String,
          trimResult As Boolean)
    _rowQueryOperator = queryOperator
    _rowQueryCaseSensitive = queryCaseSensitive
    _rowQuerySearchValue = querySearchValue
    _cellReplaceOperator = replaceOperator
    ' No separate case-sensitivity argument exists for the replacement, so the row query's setting
    ' is copied.
    _cellReplaceCaseSensitive = _rowQueryCaseSensitive
    ' Everything replaces the whole value and needs no search text. Every other mode searches
    ' cells for the same text the row query used.
    If _cellReplaceOperator <> ReplaceCellValueStringOperator.Everything Then
      _cellSearchValue = _rowQuerySearchValue
    Else
      _cellSearchValue = String.Empty
    End If
    _cellReplaceValue = replaceValue

    _trimWhitespaceFromResult = trimResult
  End Sub

  Public ReadOnly Property RowQueryOperator As StringOperator
    Get
      Return _rowQueryOperator
    End Get
  End Property

  Public ReadOnly Property RowQuerySearchValue As String
    Get
      Return _rowQuerySearchValue
    End Get
  End Property

  Public ReadOnly Property RowQueryCaseSensitive As Boolean
    Get
      Return _rowQueryCaseSensitive
    End Get
  End Property

  Public ReadOnly Property CellReplaceOperator As ReplaceCellValueStringOperator
    Get
      Return _cellReplaceOperator
    End Get
  End Property

  Public ReadOnly Property CellReplaceCaseSensitive As Boolean
    Get
      Return _cellReplaceCaseSensitive
    End Get
  End Property

  Public ReadOnly Property CellSearchValue As String
    Get
      Return _cellSearchValue
    End Get
  End Property

  Public ReadOnly Property CellReplaceValue As String
    Get
      Return _cellReplaceValue
    End Get
  End Property


  ''' <summary>
  ''' Returns True and writes newValue only when a replacement was produced. On False, newValue is
  ''' left as the caller passed it.
  ''' </summary>
  Public Function TryGetNewCellValue(oldValue As String, ByRef newValue As String) As Boolean
    Dim changed As Boolean = False
    Dim found As Boolean = False
    Dim regexMatch As Match ' wird gebraucht wenn als suchtext ein regulärer ausdruck verwendet wurde.
    Dim tempString As String

    ' A null, empty or whitespace-only value changes only in Everything mode with a non-empty
    ' replacement. For example, "  " with replacement "X" becomes "X".
    If String.IsNullOrWhiteSpace(oldValue) Then
      If Me.CellReplaceOperator = ReplaceCellValueStringOperator.Everything Then
        If Not String.IsNullOrEmpty(Me.CellReplaceValue) Then
          newValue = Me.CellReplaceValue
          changed = True
        End If
      End If
    Else
      Select Case Me.CellReplaceOperator
        Case ReplaceCellValueStringOperator.Anywhere 'replace funktion
          If Me.CellReplaceCaseSensitive Then
            ' StringReplacer returns the input unchanged for an empty search text, so the
            ' comparison below leaves changed False.
            tempString = StringReplacer(oldValue, Me.CellSearchValue, Me.CellReplaceValue, StringComparison.CurrentCulture)
          Else
            tempString = StringReplacer(oldValue, Me.CellSearchValue, Me.CellReplaceValue, StringComparison.CurrentCultureIgnoreCase)
          End If
          If tempString <> oldValue Then
            newValue = tempString
            changed = True
          End If

        Case ReplaceCellValueStringOperator.Start
          ' A prefix test, using the current culture and honouring the case setting.
          found = oldValue.StartsWith(Me.CellSearchValue, If(Me.CellReplaceCaseSensitive, StringComparison.CurrentCulture, StringComparison.CurrentCultureIgnoreCase))
          If found Then
            newValue = String.Format("", Me.CellReplaceValue, oldValue.Substring(Me.CellSearchValue.Length))
            changed = True
          End If

        Case ReplaceCellValueStringOperator.End
          If Me.CellReplaceCaseSensitive Then
            ' A suffix test, using the same comparison choice as the Start case.
            found = oldValue.EndsWith(Me.CellSearchValue, StringComparison.CurrentCulture)
          Else
            found = oldValue.EndsWith(Me.CellSearchValue, StringComparison.CurrentCultureIgnoreCase)
          End If
          If found Then
            newValue = String.Format("", oldValue.Substring(0, oldValue.Length - Me.CellSearchValue.Length), Me.CellReplaceValue)
            changed = True
          End If

        Case ReplaceCellValueStringOperator.RegularExpression 'regulärer ausdruck
          ' The pattern is used with default regex options, and every match is replaced by an
          ' empty string. An invalid pattern makes Regex throw an ArgumentException.
          tempString = Regex.Replace(oldValue, Me.CellSearchValue, String.Empty)
          If tempString <> oldValue Then
            newValue = tempString
            changed = True
          End If

        Case ReplaceCellValueStringOperator.RegularExpressionInverse
          ' Only the first match is kept. For example, "AB-123" with pattern \d+ gives "123".
          regexMatch = Regex.Match(oldValue, Me.CellSearchValue)
          If regexMatch.Success Then
            newValue = regexMatch.Value
            changed = True
          End If

        Case ReplaceCellValueStringOperator.Everything
          ' For a non-blank value this always counts as a change, even if the replacement equals
          ' the old text.
          newValue = Me.CellReplaceValue
          changed = True
      End Select
    End If


    If changed Then
      ' Trimming runs after every mode, so a result can end up blank even though a change was
      ' reported.
      If _trimWhitespaceFromResult Then
        newValue = newValue.Trim
      End If
      Return True
    End If

    Return False
  End Function


  ''' <summary>
  ''' Replaces all non-overlapping occurrences from left to right. For example, "aXbXc", "x", "-"
  ''' with the ignore-case comparison: matches at index 1 and index 3 give "a-b-c".
  ''' </summary>
  Private Shared Function StringReplacer(oldValue As String, searchValue As String, replaceValue As String, comparison As StringComparison) As String
    Dim tempStringBuilder As New StringBuilder
    Dim index As Integer
    Dim tempStartIndex As Integer = 0

    ' An empty search text would match at every position, so the loop below would never advance.
    If String.IsNullOrEmpty(searchValue) Then
      Return oldValue
    End If

    Do
      index = oldValue.IndexOf(searchValue, tempStartIndex, comparison)
      If index <> -1 Then
        ' Copies the unmatched text between the previous match end and this match.
        tempStringBuilder.Append(oldValue.Substring(tempStartIndex, index - tempStartIndex))
        tempStartIndex = index
      Else
        Exit Do
      End If
      tempStringBuilder.Append(replaceValue)
      ' Skips past the match, so matches never overlap. For example, "aaa" with search "aa" is
      ' replaced once, leaving the final "a".
      tempStartIndex += searchValue.Length
    Loop

    ' Appends the tail after the last match, or the whole input when nothing matched.
    tempStringBuilder.Append(oldValue.Substring(tempStartIndex))

    Return tempStringBuilder.ToString
  End Function

End Class
End Namespace
