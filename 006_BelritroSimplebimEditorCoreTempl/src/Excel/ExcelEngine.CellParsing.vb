' Reads typed values and string lists out of Excel worksheet cells for the template engine. Each
' reader turns a cell value into text, applies plain text replacements in the order the dictionary
' enumerates them, then parses the result, falling back to a default when the cell is empty or
' cannot be parsed. The list readers share ParseListString, which splits cell text into lines, and
' ParseListItems, which expands items into replacement lists. ReadMultiCellCollection walks a
' block of rows and columns starting at a cell and reports through totalRows how many rows it
' covered.
Imports Infragistics.Documents.Excel
Imports Infragistics.Documents.Excel.CalcEngine
Imports Belritro.Simplebim.Template.TE100v100
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Common
Imports Belritro.Simplebim.Developer.Core.Libraries

Namespace Excel


    Partial Public Class ExcelEngine

        ''' <summary>
        ''' A Double cell value is returned as is, so replacements apply only to values stored as
        ''' other types. For any other value, the replaced text goes to
        ''' TemplateEngine.ParseNullableDouble together with the default.
        ''' </summary>
        Friend Shared Function ReadCardinality(targetCell As WorksheetCell, defaultValue As Double?, replacements As Dictionary(Of String, String)) As Double?

            If (targetCell.Value Is Nothing) Then
                Return defaultValue
            End If

            If (TypeOf (targetCell.Value) Is Double) Then
                Return CDbl(targetCell.Value)
            End If

            Dim streamTemplate = targetCell.Value.ToString()

            For Each item In replacements
                streamTemplate = streamTemplate.Replace(item.Key, item.Value)
            Next

            Return TemplateEngine.ParseNullableDouble(streamTemplate, defaultValue)
        End Function

        ''' <summary>
        ''' Reads the cell as a percentage and stores its complement as a fraction. For example, 25
        ''' gives 1 - 25/100 = 0.75. It returns False and leaves newValue untouched when the cell
        ''' gives no number.
        ''' </summary>
        Friend Shared Function ReadCardinalityInverse(targetCell As WorksheetCell, replacements As Dictionary(Of String, String), ByRef newValue As Double) As Boolean
            Dim cellCardinality = ReadCardinality(targetCell, Nothing, replacements)

            If (cellCardinality Is Nothing) Then
                Return False
            End If

            newValue = 1 - (cellCardinality.Value / 100)

            Return True
        End Function

        Friend Shared Function ReadInteger(targetCell As WorksheetCell, defaultValue As Integer?, replacements As Dictionary(Of String, String)) As Integer?
            If (targetCell.Value Is Nothing) Then
                Return defaultValue
            End If

            ' Only boxed Integer values take this shortcut. A Double such as 3.0 goes through
            ' ToString and parses as "3", while 3.5 fails TryParse and yields the default.
            If (TypeOf (targetCell.Value) Is Integer) Then
                Return CInt(targetCell.Value)
            End If

            Dim streamTemplate = targetCell.Value.ToString()

            For Each item In replacements
                streamTemplate = streamTemplate.Replace(item.Key, item.Value)
            Next

            Dim numberValue As Integer
            If (Integer.TryParse(streamTemplate, numberValue)) Then
                Return numberValue
            End If

            Return defaultValue
        End Function


        Friend Shared Function ReadBoolean(targetCell As WorksheetCell, defaultValue As Boolean?, replacements As Dictionary(Of String, String)) As Boolean?
            If (targetCell.Value Is Nothing) Then
                Return defaultValue
            End If

            Dim streamTemplate = targetCell.Value.ToString()

            For Each item In replacements
                streamTemplate = streamTemplate.Replace(item.Key, item.Value)
            Next

            ' The match ignores case and surrounding spaces, so " YES " gives True. Any other word
            ' falls through to the default.
            Select Case streamTemplate.ToLower().Trim()
                Case "yes", "true"
                    Return True
                Case "no", "false"
                    Return False
                Case Else
                    Return defaultValue
            End Select
        End Function

        Friend Shared Function ReadDateTime(targetCell As Workbook, cellValue As Double) As Date?

            ' The parameter is the workbook, not a cell. The library uses it to convert the Excel
            ' serial date number.
            Return ExcelCalcValue.ExcelDateToDateTime(targetCell, cellValue)

        End Function

        Friend Shared Function ReadSingleCellCollection(targetCell As WorksheetCell, splitLines As Boolean, allowDuplicates As Boolean, replacements As Dictionary(Of String, String)) As List(Of String)
            Dim streamTemplate = GetCellValue(targetCell, splitLines, replacements)

            ' Text replacements are applied when the cell value is read. Passing Nothing skips
            ' list expansion.
            Return ParseListString(streamTemplate, splitLines, allowDuplicates, Nothing)

        End Function

        Friend Shared Function ReadSingleCellCollectionReplacing(targetCell As WorksheetCell, splitLines As Boolean, allowDuplicates As Boolean, replacements As Dictionary(Of String, List(Of String)), textReplacements As Dictionary(Of String, String)) As List(Of String)
            Dim streamTemplate = GetCellValue(targetCell, splitLines, textReplacements)

            Return ParseListString(streamTemplate, splitLines, allowDuplicates, replacements)
        End Function

        Friend Shared Function ParseListString(listContents As String, splitLines As Boolean, allowDuplicates As Boolean, replacements As Dictionary(Of String, List(Of String))) As List(Of String)

            If (listContents Is Nothing) Then
                Return New List(Of String)
            End If

            Dim result = New List(Of String)

            ' The text is always split on line feeds, whatever splitLines says. splitLines only
            ' decides whether each line is trimmed.
            Dim cellLines = listContents.Split(ControlChars.Lf)

            For Each cellLine In cellLines
                Dim lineValue As String
                ' Blank lines are kept as an empty string. For example, "a\n a\n\n" with trimming
                ' and no duplicates gives ["a", ""].
                If (String.IsNullOrWhiteSpace(cellLine)) Then
                    lineValue = String.Empty
                Else
                    If (splitLines) Then
                        lineValue = cellLine.Trim()
                    Else
                        lineValue = cellLine
                    End If
                End If

                ' The duplicate check uses List.Contains, so it is case-sensitive and runs before
                ' any list expansion.
                If (allowDuplicates) OrElse (Not result.Contains(lineValue)) Then
                    result.Add(lineValue)
                End If
            Next

            If (replacements Is Nothing) OrElse (replacements.Count = 0) Then
                Return result
            End If

            Return ParseListItems(result, allowDuplicates, replacements)
        End Function

        Friend Shared Function ReadMultiCellCollection(targetCell As WorksheetCell, horizontalSearch As Boolean, verticalSearch As Boolean, headerColumnOffset As Integer, separator As String, splitLines As Boolean, allowDuplicates As Boolean, replacements As Dictionary(Of String, List(Of String)), textReplacements As Dictionary(Of String, String), ByRef totalRows As Integer) As List(Of String)
            Dim targetValue As String = String.Empty
            Dim result As New List(Of String)

            ' get the row and column index of the base cell
            Dim sheet = targetCell.Worksheet
            Dim worksheetRows = sheet.Rows
            Dim referenceRow = targetCell.RowIndex
            Dim referenceColumn = targetCell.ColumnIndex

            Dim verticalIndex As Integer
            Dim stopScanning As Boolean = False
            ' we start scanning with a vertical index = 0 (the current reference row)
            While Not stopScanning
                Dim ignoreRow As Boolean = False

                ' The cell at column index 1 of the current row acts as a row marker. Text
                ' starting with "*" there skips the whole row.
                Dim previousCell As WorksheetCell = worksheetRows(referenceRow + verticalIndex).Cells(1)

                If TryGetCellValue(previousCell, True, textReplacements, targetValue) Then
                    If (targetValue.StartsWith("*")) Then
                        ignoreRow = True
                    End If
                End If

                If (ignoreRow) Then
                    ' move the position to the next cell: row=row+1/col=same
                    verticalIndex += 1
                    Continue While
                End If

                Dim newTargetCell As WorksheetCell

                Dim horizontalIndex As Integer = 0
                Dim stopReading As Boolean = False
                ' read the cells of the row until an empty cell is reached
                While Not stopReading

                    ' horizontalIndex restarts at 0 for each row. Reading stops at the first cell
                    ' for which TryGetCellValue fails.
                    newTargetCell = worksheetRows(referenceRow + verticalIndex).Cells(referenceColumn + horizontalIndex)
                    If (Not TryGetCellValue(newTargetCell, True, textReplacements, targetValue)) Then
                        stopReading = True
                        ' Continue While applies to the inner loop, whose flag is now set, so
                        ' control leaves the row.
                        Continue While

                    End If
                    result.AddRange(ParseListString(targetValue, splitLines, allowDuplicates, Nothing))

                    ' check if we are reading a single cell at a time
                    If (horizontalSearch = False) Then
                        stopReading = True
                    Else
                        horizontalIndex += 1
                    End If
                End While

                ' check if we are reading a single row at a time
                If (verticalSearch = False) Then
                    stopScanning = True
                    Continue While
                End If

                ' ok, we are in multirow mode, let's check if the next row is still a part of this table

                ' get the cell on the next row at the header column offset
                newTargetCell = worksheetRows(referenceRow + verticalIndex + 1).Cells(referenceColumn - headerColumnOffset)

                ' a value at the header column offset means the next row starts a new entry, so stop reading
                If (TryGetCellValue(newTargetCell, True, textReplacements, targetValue)) Then
                    stopScanning = True
                    Continue While
                End If

                ' get the cell with the same column index but on the next row
                newTargetCell = worksheetRows(referenceRow + verticalIndex + 1).Cells(referenceColumn)

                ' the next cell is empty, meaning the next line is not part of the table, so stop reading
                If (Not TryGetCellValue(newTargetCell, True, textReplacements, targetValue)) Then
                    stopScanning = True
                    Continue While
                End If

                ' move the position to the next row
                verticalIndex += 1
            End While

            ' point to the first free cell after the table, so we can know which is the next free row after the table
            totalRows = verticalIndex + 1


            If (Not String.IsNullOrEmpty(separator)) Then
                ' With a separator, every collected string is split and the pieces are merged
                ' case-insensitively, whatever allowDuplicates says. For example, "Wall; wall
                ' ;Door" with ";" gives Wall and Door. The HashSet does not guarantee the original
                ' order.
                Dim flattenedHeaders = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                For Each headerText In result
                    ' CChar keeps only the first character of separator. Pieces that are only
                    ' whitespace pass the empty check and are added as "" after trimming.
                    Dim rowItems = headerText.Split(CChar(separator))

                    For Each item In rowItems
                        If (Not String.IsNullOrEmpty(item)) Then
                            flattenedHeaders.Add(item.Trim())

                        End If
                    Next
                Next

                result = New List(Of String)(flattenedHeaders)
            End If

            If (replacements Is Nothing) OrElse (replacements.Count = 0) Then
                If (allowDuplicates) Then
                    Return result
                End If

                ' Without list replacements, duplicates are removed here, case-sensitively, unless
                ' they are allowed.
                Return result.Distinct().ToList()
            End If

            Return ParseListItems(result, allowDuplicates, replacements)

        End Function

        Private Shared Function ParseListItems(items As List(Of String), allowDuplicates As Boolean, replacements As Dictionary(Of String, List(Of String))) As List(Of String)
            Dim result = New List(Of String)

            For Each item In items
                ' An item that exactly matches a key is replaced in place by that key's list. For
                ' example, with {"A": ["x", "y"]}, the items ["A", "b"] become ["x", "y", "b"].
                ' Items without a key are copied unchanged.
                If replacements.ContainsKey(item) Then
                    For Each cellItem In replacements(item)
                        result.Add(cellItem)

                    Next
                    Continue For
                End If

                result.Add(item)
            Next

            If (allowDuplicates) Then
                Return result
            End If

            ' Duplicates are removed after expansion, so two keys whose lists share a value
            ' contribute it only once.
            Return result.Distinct().ToList()

        End Function

        Private Shared Sub IgnoreException(rowIndex As Integer, exception As Exception)
            ' The exception is reported as a warning naming the row and is not rethrown, so the
            ' caller can continue.
            Application.ReportWarning($"Failed to read row {rowIndex}: {exception.Message}")
        End Sub

    End Class

End Namespace
