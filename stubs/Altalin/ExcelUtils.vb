' Stand-in for the Altalin v5 platform's spreadsheet helpers (host program, not in the repository):
' cell writing and formatting on the Aspose.Cells stand-in's sheets, whose cells NPOI holds.
' Row and column indexes are zero-based.
Imports System.Runtime.CompilerServices
Imports Aspose.Cells
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel
Imports NPOI.SS.Util
Imports NPOI.XSSF.UserModel

Namespace Altalin.v5.Platform.ExcelUtils
    ''' <summary>
    ''' Writes values, comments, links, grouping, freeze panes and column widths onto NPOI sheets
    ''' held by the Worksheet and Workbook wrappers. Cell formatting works by reading a cell's
    ''' current Fmt, changing some fields and writing it back, so the format, border and decimal
    ''' calls can follow one another in any order without undoing each other. Each workbook keeps
    ''' its own cache, held weakly, that maps each distinct Fmt to one cell style, so cells with
    ''' equal formats share a style instead of creating a new one per call. A cell whose style did
    ''' not come from that cache reads back as black, 11 point, with no fill or borders. Borders map
    ''' to thin only when the style is Thin and to none otherwise, and vertical alignment maps to
    ''' centre or bottom. In .xls workbooks, a colour missing from the palette takes over a slot,
    ''' counting down from 63 to 10; once those slots are used up, the nearest palette colour is
    ''' used instead.
    ''' </summary>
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

        ''' <summary>A cell's format, colours as ARGB (Back 0: no fill); cells of one format share one workbook style.</summary>
        Private Structure Fmt
            Dim Back, Fore, Size, Rotation, RightColor, TopColor, LeftColor, BottomColor As Integer, NumberFormat As Short, Wrap, Bold, Italic As Boolean
            Dim HAlign, VAlign As TextAlignmentType, RightStyle, TopStyle, LeftStyle, BottomStyle As CellBorderType
        End Structure

        ''' <summary>Per workbook: the styles made so far, and the next .xls palette slot a colour it lacks takes.</summary>
        Private Class Book
            Public Styles As New Dictionary(Of Fmt, ICellStyle), NextSlot As Short = 63
        End Class
        Private Shared ReadOnly Books As New ConditionalWeakTable(Of IWorkbook, Book)

        Private Shared Function Cell(ws As Worksheet, col As Integer, row As Integer) As ICell
            Return CellUtil.GetCell(CellUtil.GetRow(row, ws.Sheet), col)
        End Function

        Private Shared Function FmtOf(c As ICell) As Fmt
            Dim found = Books.GetOrCreateValue(c.Sheet.Workbook).Styles.Where(Function(p) p.Value.Index = c.CellStyle.Index)
            Return If(found.Any(), found.First().Key, New Fmt With {.Fore = Color.Black.ToArgb(), .Size = 11})
        End Function

        Private Shared Sub SetFmt(c As ICell, f As Fmt)
            Dim wb = c.Sheet.Workbook, book = Books.GetOrCreateValue(wb), s As ICellStyle = Nothing
            If Not book.Styles.TryGetValue(f, s) Then
                s = wb.CreateCellStyle()
                Dim font = wb.CreateFont()
                font.IsBold = f.Bold : font.IsItalic = f.Italic : font.FontHeightInPoints = f.Size
                s.SetFont(font)
                s.WrapText = f.Wrap : s.Rotation = CShort(f.Rotation) : s.DataFormat = f.NumberFormat
                s.Alignment = If(f.HAlign = TextAlignmentType.Center, HorizontalAlignment.Center,
                    If(f.HAlign = TextAlignmentType.Right, HorizontalAlignment.Right, HorizontalAlignment.Left))
                s.VerticalAlignment = If(f.VAlign = TextAlignmentType.Center, VerticalAlignment.Center, VerticalAlignment.Bottom)
                If f.Back <> 0 Then s.FillPattern = FillPattern.SolidForeground
                Dim line = Function(t As CellBorderType) If(t = CellBorderType.Thin, BorderStyle.Thin, BorderStyle.None)
                s.BorderRight = line(f.RightStyle) : s.BorderTop = line(f.TopStyle) : s.BorderLeft = line(f.LeftStyle) : s.BorderBottom = line(f.BottomStyle)
                If TypeOf s Is XSSFCellStyle Then
                    Dim xs = DirectCast(s, XSSFCellStyle), rgb = Function(argb As Integer) New XSSFColor(BitConverter.GetBytes(argb).Reverse().ToArray())
                    If f.Back <> 0 Then xs.SetFillForegroundColor(rgb(f.Back))
                    DirectCast(font, XSSFFont).SetColor(rgb(f.Fore))
                    xs.SetRightBorderColor(rgb(f.RightColor)) : xs.SetTopBorderColor(rgb(f.TopColor)) : xs.SetLeftBorderColor(rgb(f.LeftColor)) : xs.SetBottomBorderColor(rgb(f.BottomColor))
                Else
                    ' An .xls file names colours by palette slot: a colour the palette lacks takes over one, from the last down to 10.
                    Dim palette = DirectCast(wb, HSSFWorkbook).GetCustomPalette()
                    Dim slot = Function(argb As Integer) As Short
                                   Dim k = Color.FromArgb(argb)
                                   If palette.FindColor(k.R, k.G, k.B) Is Nothing AndAlso book.NextSlot >= 10 Then palette.SetColorAtIndex(book.NextSlot, k.R, k.G, k.B) : book.NextSlot -= 1S
                                   Return If(palette.FindColor(k.R, k.G, k.B), palette.FindSimilarColor(k.R, k.G, k.B)).Indexed
                               End Function
                    s.FillForegroundColor = slot(f.Back) : font.Color = slot(f.Fore)
                    s.RightBorderColor = slot(f.RightColor) : s.TopBorderColor = slot(f.TopColor) : s.LeftBorderColor = slot(f.LeftColor) : s.BottomBorderColor = slot(f.BottomColor)
                End If
                book.Styles.Add(f, s)
            End If
            c.CellStyle = s
        End Sub

        Public Shared Function CreateWorkbook(format As FileFormatType) As Workbook
            Return New Workbook(format)
        End Function

        Public Shared Function WorksheetExists(wb As Workbook, index As Integer) As Boolean
            Return index < wb.Document.NumberOfSheets
        End Function

        Public Shared Function RenameAddWorksheet(wb As Workbook, index As Integer, name As String) As Worksheet
            Dim ws As New Worksheet(wb.Document.GetSheetAt(index))
            ws.Name = name
            Return ws
        End Function

        Public Shared Function AddWorksheet(wb As Workbook, name As String) As Worksheet
            Return New Worksheet(wb.Document.CreateSheet(name))
        End Function

        Public Shared Sub FormatWorksheet(ws As Worksheet, showGridLines As Boolean, showRowColHeaders As Boolean, showZeros As Boolean)
            ws.Sheet.DisplayGridlines = showGridLines
            ws.Sheet.DisplayRowColHeadings = showRowColHeaders
            ws.Sheet.DisplayZeros = showZeros
        End Sub

        Private Shared Sub Format(c As ICell, back As Color, fore As Color, wrap As Boolean, bold As Boolean, size As Integer,
                                  hAlign As TextAlignmentType, vAlign As TextAlignmentType, italic As Boolean, rotation As Integer,
                                  pattern As BackgroundType)
            Dim f = FmtOf(c)
            If pattern = BackgroundType.Solid Then f.Back = back.ToArgb()
            f.Fore = fore.ToArgb() : f.Wrap = wrap : f.Bold = bold : f.Size = size : f.Italic = italic
            f.HAlign = hAlign : f.VAlign = vAlign : f.Rotation = rotation
            SetFmt(c, f)
        End Sub

        Public Shared Sub WriteStringCell(ws As Worksheet, col As Integer, row As Integer, text As String, back As Color, fore As Color,
                                          wrap As Boolean, bold As Boolean, size As Integer, hAlign As TextAlignmentType,
                                          vAlign As TextAlignmentType, italic As Boolean, rotation As Integer, pattern As BackgroundType)
            Dim c = Cell(ws, col, row)
            c.SetCellValue(text)
            Format(c, back, fore, wrap, bold, size, hAlign, vAlign, italic, rotation, pattern)
        End Sub

        Public Shared Sub WriteDoubleCell(ws As Worksheet, col As Integer, row As Integer, value As Double, back As Color, fore As Color,
                                          wrap As Boolean, bold As Boolean, size As Integer, hAlign As TextAlignmentType,
                                          vAlign As TextAlignmentType, italic As Boolean, pattern As BackgroundType, isDecimal As Boolean)
            Dim c = Cell(ws, col, row)
            c.SetCellValue(value)
            Format(c, back, fore, wrap, bold, size, hAlign, vAlign, italic, 0, pattern)
            If isDecimal Then SetDoubleCellDecimals(ws, col, row, 2)
        End Sub

        Public Shared Sub SetDoubleCellDecimals(ws As Worksheet, col As Integer, row As Integer, decimals As Integer)
            Dim c = Cell(ws, col, row), f = FmtOf(c)
            f.NumberFormat = ws.Sheet.Workbook.CreateDataFormat().GetFormat(If(decimals > 0, "0." & New String("0"c, decimals), "0"))
            SetFmt(c, f)
        End Sub

        ''' <summary>Sets the chosen sides (right, top, left, bottom) to one colour and line style.</summary>
        Public Shared Sub SetCellBorders(ws As Worksheet, col As Integer, row As Integer, color As Color, style As CellBorderType,
                                         right As Boolean, top As Boolean, left As Boolean, bottom As Boolean)
            Dim c = Cell(ws, col, row), f = FmtOf(c)
            If right Then f.RightColor = color.ToArgb() : f.RightStyle = style
            If top Then f.TopColor = color.ToArgb() : f.TopStyle = style
            If left Then f.LeftColor = color.ToArgb() : f.LeftStyle = style
            If bottom Then f.BottomColor = color.ToArgb() : f.BottomStyle = style
            SetFmt(c, f)
        End Sub

        Public Shared Sub SetCellBorders(ws As Worksheet, col As Integer, row As Integer,
                                         rightColor As Color, rightStyle As CellBorderType, topColor As Color, topStyle As CellBorderType,
                                         leftColor As Color, leftStyle As CellBorderType, bottomColor As Color, bottomStyle As CellBorderType)
            Dim c = Cell(ws, col, row), f = FmtOf(c)
            f.RightColor = rightColor.ToArgb() : f.TopColor = topColor.ToArgb() : f.LeftColor = leftColor.ToArgb() : f.BottomColor = bottomColor.ToArgb()
            f.RightStyle = rightStyle : f.TopStyle = topStyle : f.LeftStyle = leftStyle : f.BottomStyle = bottomStyle
            SetFmt(c, f)
        End Sub

        Public Shared Sub GetCellBorders(ws As Worksheet, col As Integer, row As Integer,
                                         ByRef rightColor As Color, ByRef rightStyle As CellBorderType, ByRef topColor As Color, ByRef topStyle As CellBorderType,
                                         ByRef leftColor As Color, ByRef leftStyle As CellBorderType, ByRef bottomColor As Color, ByRef bottomStyle As CellBorderType)
            Dim f = FmtOf(Cell(ws, col, row))
            rightColor = Color.FromArgb(f.RightColor) : topColor = Color.FromArgb(f.TopColor) : leftColor = Color.FromArgb(f.LeftColor) : bottomColor = Color.FromArgb(f.BottomColor)
            rightStyle = f.RightStyle : topStyle = f.TopStyle : leftStyle = f.LeftStyle : bottomStyle = f.BottomStyle
        End Sub

        Public Shared Sub WriteComment(ws As Worksheet, col As Integer, row As Integer, text As String)
            Dim helper = ws.Sheet.Workbook.GetCreationHelper(), anchor = helper.CreateClientAnchor()
            anchor.Col1 = col : anchor.Row1 = row : anchor.Col2 = col + 3 : anchor.Row2 = row + 4
            Cell(ws, col, row).CellComment = If(ws.Sheet.DrawingPatriarch, ws.Sheet.CreateDrawingPatriarch()).CreateCellComment(anchor)
            Cell(ws, col, row).CellComment.String = helper.CreateRichTextString(text)
        End Sub

        Public Shared Sub SetCellHyperlink(ws As Worksheet, col As Integer, row As Integer, url As String)
            Dim link = ws.Sheet.Workbook.GetCreationHelper().CreateHyperlink(HyperlinkType.Url)
            link.Address = url
            Cell(ws, col, row).Hyperlink = link
        End Sub

        Public Shared Sub GroupRows(ws As Worksheet, firstRow As Integer, lastRow As Integer, collapse As Boolean)
            ws.Sheet.GroupRow(firstRow, lastRow)
            If collapse Then ws.Sheet.SetRowGroupCollapsed(firstRow, True)
        End Sub

        Public Shared Sub GroupColumns(ws As Worksheet, firstCol As Integer, lastCol As Integer, collapse As Boolean)
            ws.Sheet.GroupColumn(firstCol, lastCol)
            If collapse Then ws.Sheet.SetColumnGroupCollapsed(firstCol, True)
        End Sub

        ''' <summary>Freezes the rows above row + frozenRows and the columns left of col + frozenCols.</summary>
        Public Shared Sub FreezePanes(ws As Worksheet, row As Integer, col As Integer, frozenRows As Integer, frozenCols As Integer)
            ws.Sheet.CreateFreezePane(col + frozenCols, row + frozenRows)
        End Sub

        Public Shared Sub AutoFitColumns(ws As Worksheet)
            Dim last = 0
            For Each r As IRow In ws.Sheet : last = Math.Max(last, r.LastCellNum) : Next
            For col = 0 To last - 1 : ws.Sheet.AutoSizeColumn(col) : Next
        End Sub

        Public Shared Sub AutoFitRows(ws As Worksheet)
            For Each r As IRow In ws.Sheet : ws.Sheet.AutoSizeRow(r.RowNum) : Next
        End Sub

        ''' <summary>The width in characters.</summary>
        Public Shared Function GetColumnWidth(ws As Worksheet, col As Integer) As Double
            Return ws.Sheet.GetColumnWidth(col) / 256
        End Function

        Public Shared Sub SetColumnWidth(ws As Worksheet, col As Integer, width As Double)
            ws.Sheet.SetColumnWidth(col, width * 256)
        End Sub

        Public Shared Function SaveFile(wb As Workbook, fileName As String, format As FileFormatType) As Boolean
            wb.Save(fileName, format)
            Return True
        End Function
    End Class
End Namespace
