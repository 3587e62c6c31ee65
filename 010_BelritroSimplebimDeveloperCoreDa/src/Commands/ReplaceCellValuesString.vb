Imports System.Text
Imports System.Text.RegularExpressions
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query

Namespace Commands

    ''' <summary>
    ''' Replace string in cell values usually with another string. There are multiple methods of replacement and defining the target cells are flexible.
    ''' </summary>
    Public NotInheritable Class ReplaceCellValuesString
        Inherits ReplaceCellValuesBase

        Private _rowQueryOperator As StringOperator
        Private _rowQueryCaseSensitive As Boolean
        Private _rowQuerySearchValue As String
        Private _cellSearchValue As String
        Private _cellReplaceOperator As ReplaceCellValueStringOperator
        Private _cellReplaceCaseSensitive As Boolean
        Private _cellReplaceValue As String
        Private _trimWhitespaceFromResult As Boolean

#Region "CONSTRUCTORS"

        ''' <summary>
        ''' Replace string in cell values usually with another string. There are multiple methods of replacement and defining the target cells are flexible. This constructor replaces cell values in the same column that the row query uses.
        ''' </summary>
        ''' <param name="table">Table containing the rows and columns.</param>
        ''' <param name="rows">Collection of rows in which cell should be replaced.</param>
        ''' <param name="rowQueryColumnIdentity">Column identity of the cell used to filter rows to modify.</param>
        ''' <param name="rowQueryOperator">How should the value in the cell be evaluated to decide if the row should be modified or not.</param>
        ''' <param name="rowQueryCaseSensitive">Should the query use case sensitive evaluation?</param>
        ''' <param name="rowQuerySearchValue">Value for the query </param>
        ''' <param name="cellReplaceOperator">How should the text in the cell value be replaced.</param>
        ''' <param name="cellReplaceValue">The replacement value.</param>
        ''' <param name="trimWhitespaceFromResult">Should leading or trailing whitespace be trimmed from the result?</param>
        ''' <exception cref="System.ArgumentNullException">Table is nothing.</exception>
        ''' <exception cref="System.ArgumentNullException">Row is nothing.</exception>
        ''' <exception cref="System.ArgumentNullException">Column identity is nothing.</exception>
        ''' <exception cref="System.ArgumentNullException">Query operator is nothing.</exception>
        ''' <exception cref="System.ArgumentNullException">Replace operator is nothing.</exception>
        ''' <exception cref="System.ArgumentException">Table is disposed.</exception>
        ''' <exception cref="System.ArgumentException">Column identity is generated identity.</exception>
        ''' <exception cref="System.ArgumentException">Column identity belongs to a column in a different table than the target table.</exception>
        ''' <summary>As the overload with rows, over all rows of the table.</summary>
        Public Sub New(ByVal table As DataModel.Table, ByVal rowQueryColumnIdentity As IdentityBase, ByVal rowQueryOperator As StringOperator, ByVal rowQueryCaseSensitive As Boolean, ByVal rowQuerySearchValue As String, ByVal cellReplaceOperator As ReplaceCellValueStringOperator, ByVal cellReplaceValue As String, ByVal trimWhitespaceFromResult As Boolean)
            Me.New(table, table.Rows, rowQueryColumnIdentity, rowQueryOperator, rowQueryCaseSensitive, rowQuerySearchValue, cellReplaceOperator, cellReplaceValue, trimWhitespaceFromResult)
        End Sub

        Public Sub New(ByVal table As DataModel.Table, ByVal rows As IEnumerable(Of DataModel.Row), ByVal rowQueryColumnIdentity As IdentityBase, ByVal rowQueryOperator As StringOperator, ByVal rowQueryCaseSensitive As Boolean, ByVal rowQuerySearchValue As String, ByVal cellReplaceOperator As ReplaceCellValueStringOperator, ByVal cellReplaceValue As String, ByVal trimWhitespaceFromResult As Boolean)
            ' Only the query column is passed on, so this overload replaces values in the column
            ' the rows are filtered by.
            MyBase.New(table, rows, rowQueryColumnIdentity)

            Initialize(rowQueryOperator, rowQueryCaseSensitive, rowQuerySearchValue, cellReplaceOperator, cellReplaceValue, trimWhitespaceFromResult)
        End Sub

        ''' <summary>
        ''' Replace string in cell values usually with another string. There are multiple methods of replacement and defining the target cells are flexible.
        ''' </summary>
        ''' <param name="table">Table containing the rows and columns.</param>
        ''' <param name="rows">Collection of rows whose cells should be modified.</param>
        ''' <param name="rowQueryColumnIdentity">Column identity of the cell used to filter rows to modify.</param>
        ''' <param name="cellReplaceColumnIdentity">Column identity of the cells whose value should be replaced.</param>
        ''' <param name="rowQueryOperator">How should the value in the cell be evaluated to decide if the row should be modified or not.</param>
        ''' <param name="rowQueryCaseSensitive">Should the query use case sensitive evaluation?</param>
        ''' <param name="rowQuerySearchValue">Value for the query </param>
        ''' <param name="cellReplaceOperator">How should the text in the cell value be replaced.</param>
        ''' <param name="cellReplaceValue">The replacement value.</param>
        ''' <param name="trimWhitespaceFromResult">Should leading or trailing whitespace be trimmed from the result?</param>
        ''' <exception cref="System.ArgumentNullException">Table is nothing.</exception>
        ''' <exception cref="System.ArgumentNullException">Row is nothing.</exception>
        ''' <exception cref="System.ArgumentNullException">Row query column identity is nothing.</exception>
        ''' <exception cref="System.ArgumentNullException">Cell replace column identity is nothing.</exception>
        ''' <exception cref="System.ArgumentNullException">Query operator is nothing.</exception>
        ''' <exception cref="System.ArgumentNullException">Replace operator is nothing.</exception>
        ''' <exception cref="System.ArgumentException">Table is disposed.</exception>
        ''' <exception cref="System.ArgumentException">Column identity is generated identity.</exception>
        ''' <exception cref="System.ArgumentException">Column identity belongs to a column in a different table than the target table.</exception>
        Public Sub New(ByVal table As DataModel.Table, ByVal rows As IEnumerable(Of DataModel.Row), ByVal rowQueryColumnIdentity As IdentityBase, ByVal cellReplaceColumnIdentity As IdentityBase, ByVal rowQueryOperator As StringOperator, ByVal rowQueryCaseSensitive As Boolean, ByVal rowQuerySearchValue As String, ByVal cellReplaceOperator As ReplaceCellValueStringOperator, ByVal cellReplaceValue As String, ByVal trimWhitespaceFromResult As Boolean)
            MyBase.New(table, rows, rowQueryColumnIdentity, cellReplaceColumnIdentity)

            Initialize(rowQueryOperator, rowQueryCaseSensitive, rowQuerySearchValue, cellReplaceOperator, cellReplaceValue, trimWhitespaceFromResult)
        End Sub

        Private Sub Initialize(ByVal rowQueryOperator As StringOperator, ByVal rowQueryCaseSensitive As Boolean, ByVal rowQuerySearchValue As String, ByVal cellReplaceOperator As ReplaceCellValueStringOperator, ByVal cellReplaceValue As String, ByVal trimWhitespaceFromResult As Boolean)
            _rowQueryOperator = rowQueryOperator
            _rowQueryCaseSensitive = rowQueryCaseSensitive
            _rowQuerySearchValue = rowQuerySearchValue
            _cellReplaceOperator = cellReplaceOperator
            ' Cell matching has no separate case flag. It always follows the row query's case
            ' sensitivity.
            _cellReplaceCaseSensitive = _rowQueryCaseSensitive
            ' The cell search text is not passed in. It reuses the row query search value, except
            ' for Everything, where the whole value is replaced and no search text is used.
            _cellSearchValue = If(Me.CellReplaceOperator = ReplaceCellValueStringOperator.Everything, String.Empty, _rowQuerySearchValue)
            _cellReplaceValue = cellReplaceValue
            _trimWhitespaceFromResult = trimWhitespaceFromResult
        End Sub

#End Region

#Region "PROPERTIES"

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

#End Region

#Region "PUBLIC METHODS"

        ''' <summary>
        ''' Try to get the new cell value after applying the operator.
        ''' </summary>
        ''' <param name="oldValue">Old cell value.</param>
        ''' <param name="newValue">New cell value.</param>
        ''' <returns>Cell value is modified.</returns>
        Public Function TryGetNewCellValue(ByVal oldValue As String, ByRef newValue As String) As Boolean

            ' newValue is ByRef and is only assigned on paths that set changed. When False is
            ' returned, the caller's variable keeps whatever it held before.
            Dim modified As Boolean
            Dim changed As Boolean = False
            Dim newString As String
            Dim regexMatch As Match

            ' Nothing, empty and whitespace-only values are never searched. Only Everything can
            ' write into such a cell.
            If String.IsNullOrWhiteSpace(oldValue) = False Then

                Select Case Me.CellReplaceOperator

                    Case ReplaceCellValueStringOperator.Start
                        '" XYZ ABC XYZ "

                        If Me.CellReplaceCaseSensitive = True Then

                            ' Only one leading occurrence is replaced, and the rest is kept by
                            ' cutting CellSearchValue.Length characters. Example: "XYZ ABC XYZ"
                            ' with search "XYZ" and replace "Q" gives "Q ABC XYZ". An empty search
                            ' value matches every cell, so the replace value is put in front.
                            If oldValue.StartsWith(Me.CellSearchValue, StringComparison.CurrentCulture) = True Then

                                'Get newValue
                                newValue = String.Format("{0}{1}", Me.CellReplaceValue, oldValue.Substring(Me.CellSearchValue.Length))
                                changed = True

                            End If

                        Else

                            If oldValue.StartsWith(Me.CellSearchValue, StringComparison.CurrentCultureIgnoreCase) = True Then

                                'Get newValue
                                newValue = String.Format("{0}{1}", Me.CellReplaceValue, oldValue.Substring(Me.CellSearchValue.Length))
                                changed = True

                            End If

                        End If

                    Case ReplaceCellValueStringOperator.End
                        '" XYZ ABC XYZ "

                        If Me.CellReplaceCaseSensitive = True Then

                            ' Only the trailing occurrence is replaced. Example: "XYZ ABC XYZ"
                            ' with search "XYZ" and replace "Q" gives "XYZ ABC Q".
                            If oldValue.EndsWith(Me.CellSearchValue, StringComparison.CurrentCulture) = True Then

                                'Get newValue
                                newValue = String.Format("{0}{1}", oldValue.Substring(0, oldValue.Length - Me.CellSearchValue.Length), Me.CellReplaceValue)
                                changed = True

                            End If

                        Else

                            If oldValue.EndsWith(Me.CellSearchValue, StringComparison.CurrentCultureIgnoreCase) = True Then

                                'Get newValue
                                newValue = String.Format("{0}{1}", oldValue.Substring(0, oldValue.Length - Me.CellSearchValue.Length), Me.CellReplaceValue)
                                changed = True

                            End If

                        End If

                    ' Every non-overlapping occurrence is replaced. Example: "XYZ ABC XYZ" with
                    ' search "XYZ" and replace "Q" gives "Q ABC Q".
                    Case ReplaceCellValueStringOperator.Anywhere
                        '" XYZ ABC XYZ "

                        If Me.CellReplaceCaseSensitive = True Then

                            newString = ReplaceAll(oldValue, Me.CellSearchValue, Me.CellReplaceValue, StringComparison.CurrentCulture)

                            ' The result must differ from the old value before the cell counts as
                            ' changed. A case-insensitive hit replaced by the same text therefore
                            ' reports no change.
                            If newString <> oldValue Then

                                'Get newValue
                                newValue = newString
                                changed = True

                            End If

                        Else

                            newString = ReplaceAll(oldValue, Me.CellSearchValue, Me.CellReplaceValue, StringComparison.CurrentCultureIgnoreCase)

                            If newString <> oldValue Then

                                'Get newValue
                                newValue = newString
                                changed = True

                            End If

                        End If

                    Case ReplaceCellValueStringOperator.RegularExpression

                        ' The pattern is CellSearchValue with default options, so the case flag
                        ' does not affect the regex. It only affects the literal replace below.
                        regexMatch = Regex.Match(oldValue, Me.CellSearchValue)
                        newString = Engine.GetMatchValue(regexMatch)

                        If newString IsNot Nothing Then

                            If Me.CellReplaceCaseSensitive = True Then
                                ' The matched text is treated as a literal, and all of its
                                ' occurrences are replaced, not just the matched position.
                                ' Example: pattern "\d+" on "A12 B12" matches "12", and replacing
                                ' it with "#" gives "A# B#".
                                newString = ReplaceAll(oldValue, newString, Me.CellReplaceValue, StringComparison.CurrentCulture)
                            Else
                                newString = ReplaceAll(oldValue, newString, Me.CellReplaceValue, StringComparison.CurrentCultureIgnoreCase)
                            End If

                            If newString <> oldValue Then

                                'Get newValue
                                newValue = newString
                                changed = True

                            End If

                        End If

                    ' The inverse mode keeps only the matched text as the new value and never uses
                    ' CellReplaceValue.
                    Case ReplaceCellValueStringOperator.RegularExpressionInverse

                        regexMatch = Regex.Match(oldValue, Me.CellSearchValue)

                        'Get newValue
                        newValue = Engine.GetMatchValue(regexMatch)

                        ' This is reported as changed even when the matched text equals the whole
                        ' old value.
                        If newValue IsNot Nothing Then
                            changed = True
                        End If

                    ' The value is always reported as changed, even if it already equals
                    ' CellReplaceValue.
                    Case ReplaceCellValueStringOperator.Everything
                        '" XYZ ABC XYZ "

                        newValue = Me.CellReplaceValue
                        changed = True

                End Select

            ElseIf Me.CellReplaceOperator = ReplaceCellValueStringOperator.Everything Then

                ' A blank cell is only changed when there is a non-empty replacement. Replacing
                ' blank with empty is not reported as a change.
                If String.IsNullOrEmpty(Me.CellReplaceValue) = False Then

                    newValue = Me.CellReplaceValue
                    changed = True

                End If

            End If

            ' Trimming happens after the replacement and only on changed values. Cells that were
            ' not changed keep their spaces.
            If changed = True Then

                If _trimWhitespaceFromResult = True AndAlso newValue IsNot Nothing Then
                    ' Trimming can turn a changed value back into the old one. For example,
                    ' Everything with " A " on a cell holding "A" still returns True.
                    newValue = newValue.Trim()
                End If

                modified = True

            Else

                modified = False

            End If

            Return modified

        End Function

#End Region

#Region "PRIVATE METHODS"

        ''' <summary>
        ''' Replaces every non-overlapping occurrence from left to right, using the given
        ''' comparison. Text and replaceValue are used as they are.
        ''' </summary>
        Private Shared Function ReplaceAll(ByVal text As String, ByVal searchValue As String, ByVal replaceValue As String, ByVal comparison As StringComparison) As String

            ' IndexOf finds an empty search string at every position. Without this return the loop
            ' would never advance.
            If String.IsNullOrEmpty(searchValue) Then
                Return text
            End If

            Dim builder As New StringBuilder()

            ' Start at the beginning of the old string.
            Dim index As Integer = 0

            ' Example: text "aaa", search "aa" and replace "b" give "ba". The second match would
            ' start inside the first one, so it is skipped.
            Dim found As Integer = text.IndexOf(searchValue, comparison)

            While found <> -1

                ' Append segment.
                builder.Append(text.Substring(index, found - index))
                builder.Append(replaceValue)

                ' The search resumes after the matched segment, so text just inserted from
                ' replaceValue is never searched again. This holds even when replaceValue contains
                ' searchValue.
                found = found + searchValue.Length
                index = found

                ' Get index of next occurence.
                found = text.IndexOf(searchValue, found, comparison)

            End While

            ' Add remaining segment.
            builder.Append(text.Substring(index))

            ' When there is no match the builder holds a copy of text, so callers compare by value
            ' to detect a change.
            Return builder.ToString()

        End Function

#End Region

    End Class

End Namespace
