' Stand-in for the Altalin v5 platform's spreadsheet helpers (host program, not in the repository):
' cell writing and formatting on the Aspose.Cells stand-in's sheets, whose cells ClosedXML holds.
' Row and column indexes are zero-based.
Imports Aspose.Cells
Imports ClosedXML.Excel

Namespace Altalin.v5.Platform.ExcelUtils
    Public NotInheritable Class ExcelUtils
        Public Shared ReadOnly COLOR_WHITE As Color = Color.White
        Public Shared ReadOnly COLOR_BLACK As Color = Color.Black
        Public Shared ReadOnly COLOR_ORANGE As Color = Color.FromArgb(255, 192, 0)
        Public Shared ReadOnly COLOR_GRAY_DARK As Color = Color.FromArgb(89, 89, 89)
        Public Shared ReadOnly COLOR_GRAY_LIGHT As Color = Color.FromArgb(217, 217, 217)
        Public Shared ReadOnly COLOR_RED As Color = Color.FromArgb(255, 0, 0)
        Public Shared ReadOnly COLOR_GREEN_MEDIUM As Color = Color.FromArgb(0, 176, 80)
        Public Shared ReadOnly COLOR_BLUE_MEDIUM As Color = Color.FromArgb(0, 112, 192)
        Public Shared ReadOnly COLOR_YELLOW As Color = Color.FromArgb(255, 255, 0)

        Private Shared Function Cell(ws As Worksheet, col As Integer, row As Integer) As IXLCell
            Return ws.Sheet.Cell(row + 1, col + 1)
        End Function

        Public Shared Function CreateWorkbook(format As FileFormatType) As Workbook
            Return New Workbook(format)
        End Function

        Public Shared Function WorksheetExists(wb As Workbook, index As Integer) As Boolean
            Return index < wb.Document.Worksheets.Count
        End Function

        Public Shared Function RenameAddWorksheet(wb As Workbook, index As Integer, name As String) As Worksheet
            Dim ws As New Worksheet(wb.Document.Worksheet(index + 1))
            ws.Name = name
            Return ws
        End Function

        Public Shared Function AddWorksheet(wb As Workbook, name As String) As Worksheet
            Return New Worksheet(wb.Document.Worksheets.Add(name))
        End Function

        Public Shared Sub FormatWorksheet(ws As Worksheet, showGridLines As Boolean, showRowColHeaders As Boolean, showZeros As Boolean)
            ws.Sheet.ShowGridLines = showGridLines
            ws.Sheet.ShowRowColHeaders = showRowColHeaders
            ws.Sheet.ShowZeros = showZeros
        End Sub

        Private Shared Sub Format(c As IXLCell, back As Color, fore As Color, wrap As Boolean, bold As Boolean, size As Integer,
                                  hAlign As TextAlignmentType, vAlign As TextAlignmentType, italic As Boolean, rotation As Integer,
                                  pattern As BackgroundType)
            If pattern = BackgroundType.Solid Then c.Style.Fill.BackgroundColor = XLColor.FromColor(back)
            c.Style.Font.FontColor = XLColor.FromColor(fore)
            c.Style.Font.Bold = bold
            c.Style.Font.Italic = italic
            c.Style.Font.FontSize = size
            c.Style.Alignment.WrapText = wrap
            c.Style.Alignment.TextRotation = rotation
            c.Style.Alignment.Horizontal = If(hAlign = TextAlignmentType.Center, XLAlignmentHorizontalValues.Center,
                If(hAlign = TextAlignmentType.Right, XLAlignmentHorizontalValues.Right, XLAlignmentHorizontalValues.Left))
            c.Style.Alignment.Vertical = If(vAlign = TextAlignmentType.Center, XLAlignmentVerticalValues.Center, XLAlignmentVerticalValues.Bottom)
        End Sub

        Public Shared Sub WriteStringCell(ws As Worksheet, col As Integer, row As Integer, text As String, back As Color, fore As Color,
                                          wrap As Boolean, bold As Boolean, size As Integer, hAlign As TextAlignmentType,
                                          vAlign As TextAlignmentType, italic As Boolean, rotation As Integer, pattern As BackgroundType)
            Dim c = Cell(ws, col, row)
            c.Value = text
            Format(c, back, fore, wrap, bold, size, hAlign, vAlign, italic, rotation, pattern)
        End Sub

        Public Shared Sub WriteDoubleCell(ws As Worksheet, col As Integer, row As Integer, value As Double, back As Color, fore As Color,
                                          wrap As Boolean, bold As Boolean, size As Integer, hAlign As TextAlignmentType,
                                          vAlign As TextAlignmentType, italic As Boolean, pattern As BackgroundType, isDecimal As Boolean)
            Dim c = Cell(ws, col, row)
            c.Value = value
            Format(c, back, fore, wrap, bold, size, hAlign, vAlign, italic, 0, pattern)
            If isDecimal Then SetDoubleCellDecimals(ws, col, row, 2)
        End Sub

        Public Shared Sub SetDoubleCellDecimals(ws As Worksheet, col As Integer, row As Integer, decimals As Integer)
            Cell(ws, col, row).Style.NumberFormat.Format = If(decimals > 0, "0." & New String("0"c, decimals), "0")
        End Sub

        Private Shared Sub SetBorder(c As IXLCell, side As Integer, color As Color, style As CellBorderType)
            Dim b = c.Style.Border
            Dim s = If(style = CellBorderType.Thin, XLBorderStyleValues.Thin, XLBorderStyleValues.None)
            Dim xc = XLColor.FromColor(color)
            Select Case side
                Case 0 : b.RightBorder = s : b.RightBorderColor = xc
                Case 1 : b.TopBorder = s : b.TopBorderColor = xc
                Case 2 : b.LeftBorder = s : b.LeftBorderColor = xc
                Case Else : b.BottomBorder = s : b.BottomBorderColor = xc
            End Select
        End Sub

        ''' <summary>Sets the chosen sides (right, top, left, bottom) to one colour and line style.</summary>
        Public Shared Sub SetCellBorders(ws As Worksheet, col As Integer, row As Integer, color As Color, style As CellBorderType,
                                         right As Boolean, top As Boolean, left As Boolean, bottom As Boolean)
            Dim c = Cell(ws, col, row)
            Dim sides = {right, top, left, bottom}
            For i = 0 To 3
                If sides(i) Then SetBorder(c, i, color, style)
            Next
        End Sub

        Public Shared Sub SetCellBorders(ws As Worksheet, col As Integer, row As Integer,
                                         rightColor As Color, rightStyle As CellBorderType, topColor As Color, topStyle As CellBorderType,
                                         leftColor As Color, leftStyle As CellBorderType, bottomColor As Color, bottomStyle As CellBorderType)
            Dim c = Cell(ws, col, row)
            SetBorder(c, 0, rightColor, rightStyle)
            SetBorder(c, 1, topColor, topStyle)
            SetBorder(c, 2, leftColor, leftStyle)
            SetBorder(c, 3, bottomColor, bottomStyle)
        End Sub

        Public Shared Sub GetCellBorders(ws As Worksheet, col As Integer, row As Integer,
                                         ByRef rightColor As Color, ByRef rightStyle As CellBorderType, ByRef topColor As Color, ByRef topStyle As CellBorderType,
                                         ByRef leftColor As Color, ByRef leftStyle As CellBorderType, ByRef bottomColor As Color, ByRef bottomStyle As CellBorderType)
            Dim b = Cell(ws, col, row).Style.Border
            Dim styleOf = Function(s As XLBorderStyleValues) If(s = XLBorderStyleValues.None, CellBorderType.None, CellBorderType.Thin)
            Dim colorOf = Function(x As XLColor) If(x.ColorType = XLColorType.Color, x.Color, Color.Black)
            rightStyle = styleOf(b.RightBorder) : rightColor = colorOf(b.RightBorderColor)
            topStyle = styleOf(b.TopBorder) : topColor = colorOf(b.TopBorderColor)
            leftStyle = styleOf(b.LeftBorder) : leftColor = colorOf(b.LeftBorderColor)
            bottomStyle = styleOf(b.BottomBorder) : bottomColor = colorOf(b.BottomBorderColor)
        End Sub

        Public Shared Sub WriteComment(ws As Worksheet, col As Integer, row As Integer, text As String)
            Cell(ws, col, row).CreateComment().AddText(text)
        End Sub

        Public Shared Sub SetCellHyperlink(ws As Worksheet, col As Integer, row As Integer, url As String)
            Cell(ws, col, row).SetHyperlink(New XLHyperlink(url))
        End Sub

        Public Shared Sub GroupRows(ws As Worksheet, firstRow As Integer, lastRow As Integer, collapse As Boolean)
            ws.Sheet.Rows(firstRow + 1, lastRow + 1).Group(collapse)
        End Sub

        Public Shared Sub GroupColumns(ws As Worksheet, firstCol As Integer, lastCol As Integer, collapse As Boolean)
            ws.Sheet.Columns(firstCol + 1, lastCol + 1).Group(collapse)
        End Sub

        ''' <summary>Freezes the rows above row + frozenRows and the columns left of col + frozenCols.</summary>
        Public Shared Sub FreezePanes(ws As Worksheet, row As Integer, col As Integer, frozenRows As Integer, frozenCols As Integer)
            ws.Sheet.SheetView.Freeze(row + frozenRows, col + frozenCols)
        End Sub

        Public Shared Sub AutoFitColumns(ws As Worksheet)
            ws.Sheet.Columns().AdjustToContents()
        End Sub

        Public Shared Sub AutoFitRows(ws As Worksheet)
            ws.Sheet.Rows().AdjustToContents()
        End Sub

        Public Shared Function GetColumnWidth(ws As Worksheet, col As Integer) As Double
            Return ws.Sheet.Column(col + 1).Width
        End Function

        Public Shared Sub SetColumnWidth(ws As Worksheet, col As Integer, width As Double)
            ws.Sheet.Column(col + 1).Width = width
        End Sub

        Public Shared Function SaveFile(wb As Workbook, fileName As String, format As FileFormatType) As Boolean
            wb.Save(fileName, format)
            Return True
        End Function
    End Class
End Namespace
