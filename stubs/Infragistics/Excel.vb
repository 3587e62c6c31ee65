' Stand-in for the control vendor's Excel document classes (Infragistics.Documents.Excel):
' workbooks, sheets, rows and cells, read and written by NPOI (.xls and .xlsx/.xlsm/.xltx).
' Row and cell indexes are zero-based, as the callers use them.
Imports System.IO
Imports NPOI.SS.UserModel
Imports NPOI.HSSF.UserModel
Imports NPOI.XSSF.UserModel

Namespace Infragistics.Documents.Excel
    Public Enum WorkbookFormat
        Excel97To2003
        Excel97To2003Template
        Excel2007
        Excel2007MacroEnabled
        Excel2007MacroEnabledTemplate
        Excel2007Template
    End Enum

    Public Enum FillPatternStyle
        None
        Solid
        Other
    End Enum

    Public Class Workbook
        Friend ReadOnly X As IWorkbook
        Public ReadOnly Property Worksheets As WorksheetCollection
        Public ReadOnly Property CurrentFormat As WorkbookFormat

        Private Sub New(x As IWorkbook, format As WorkbookFormat)
            Me.X = x
            CurrentFormat = format
            Worksheets = New WorksheetCollection(Me)
        End Sub
        Public Sub New()
            Me.New(New XSSFWorkbook(), WorkbookFormat.Excel2007)
        End Sub

        Public Shared Function Load(stream As Stream, Optional options As Object = Nothing) As Workbook
            If Not stream.CanSeek Then
                Dim copy As New MemoryStream()
                stream.CopyTo(copy)
                copy.Position = 0
                stream = copy
            End If
            Dim wb = WorkbookFactory.Create(stream)
            Return New Workbook(wb, If(TypeOf wb Is HSSFWorkbook, WorkbookFormat.Excel97To2003, WorkbookFormat.Excel2007))
        End Function
        ''' <summary>Reads the whole file first, so the file can be saved over afterwards.</summary>
        Public Shared Function Load(fileName As String, Optional options As Object = Nothing) As Workbook
            Dim wb = WorkbookFactory.Create(New MemoryStream(File.ReadAllBytes(fileName)))
            Dim f As WorkbookFormat
            Select Case Path.GetExtension(fileName).ToLowerInvariant()
                Case ".xls" : f = WorkbookFormat.Excel97To2003
                Case ".xlt" : f = WorkbookFormat.Excel97To2003Template
                Case ".xltx" : f = WorkbookFormat.Excel2007Template
                Case ".xlsm" : f = WorkbookFormat.Excel2007MacroEnabled
                Case ".xltm" : f = WorkbookFormat.Excel2007MacroEnabledTemplate
                Case Else : f = If(TypeOf wb Is HSSFWorkbook, WorkbookFormat.Excel97To2003, WorkbookFormat.Excel2007)
            End Select
            Return New Workbook(wb, f)
        End Function
        ''' <summary>
        ''' Only records the format: the NPOI workbook underneath is not converted, so Save still
        ''' writes the file type it was loaded or created as, whereas Infragistics saves in the
        ''' format set here.
        ''' </summary>
        Public Sub SetCurrentFormat(format As WorkbookFormat)
            _CurrentFormat = format
        End Sub
        ''' <summary>
        ''' The options argument is ignored here and in both Load overloads, whereas Infragistics
        ''' reads its load and save settings from it.
        ''' </summary>
        Public Sub Save(fileName As String, Optional options As Object = Nothing)
            Using s = File.Create(fileName)
                X.Write(s)
            End Using
        End Sub
        Public Sub Save(stream As Stream, Optional options As Object = Nothing)
            X.Write(stream, True)
        End Sub
        Friend ReadOnly Property Is1904 As Boolean
            Get
                Return If(TypeOf X Is XSSFWorkbook, DirectCast(X, XSSFWorkbook).IsDate1904(), DirectCast(X, HSSFWorkbook).InternalWorkbook.IsUsing1904DateWindowing)
            End Get
        End Property
    End Class

    Public Class WorksheetCollection
        Implements IEnumerable(Of Worksheet)
        Private ReadOnly _wb As Workbook
        Friend Sub New(wb As Workbook)
            _wb = wb
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _wb.X.NumberOfSheets
            End Get
        End Property
        Default Public ReadOnly Property Item(name As String) As Worksheet
            Get
                If Not Exists(name) Then Throw New KeyNotFoundException(name)
                ' Each access wraps the sheet in a new Worksheet, so two lookups of one sheet give
                ' different objects and comparing them with Is is False, unlike Infragistics,
                ' which hands back the same instance.
                Return New Worksheet(_wb, _wb.X.GetSheet(name))
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As Worksheet
            Get
                Return New Worksheet(_wb, _wb.X.GetSheetAt(index))
            End Get
        End Property
        Public Function Exists(name As String) As Boolean
            Return _wb.X.GetSheetIndex(name) >= 0
        End Function
        Public Function Add(name As String) As Worksheet
            Return New Worksheet(_wb, _wb.X.CreateSheet(name))
        End Function
        Public Function GetEnumerator() As IEnumerator(Of Worksheet) Implements IEnumerable(Of Worksheet).GetEnumerator
            Return Enumerable.Range(0, Count).Select(Function(i) Me(i)).GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class Worksheet
        Friend ReadOnly X As ISheet
        Public ReadOnly Property Workbook As Workbook
        Public ReadOnly Property Rows As WorksheetRowCollection
        Friend Sub New(wb As Workbook, x As ISheet)
            Workbook = wb
            Me.X = x
            Rows = New WorksheetRowCollection(Me)
        End Sub
        Public Property Name As String
            Get
                Return X.SheetName
            End Get
            Set(value As String)
                Workbook.X.SetSheetName(Workbook.X.GetSheetIndex(X), value)
            End Set
        End Property
        ''' <summary>The sheet's pictures.</summary>
        Public ReadOnly Property Shapes As IEnumerable(Of WorksheetShape)
            Get
                ' Only pictures at the top level of the drawing are returned, as a new list of new
                ' WorksheetImage objects on each call; Infragistics lists every shape on the
                ' sheet, not just images.
                Dim data As IEnumerable(Of IPictureData)
                If TypeOf X Is XSSFSheet Then
                    data = If(DirectCast(X, XSSFSheet).GetDrawingPatriarch()?.GetShapes().OfType(Of XSSFPicture).Select(Function(p) CType(p.PictureData, IPictureData)), Enumerable.Empty(Of IPictureData))
                Else
                    data = If(TryCast(DirectCast(X, HSSFSheet).DrawingPatriarch, HSSFPatriarch)?.Children.OfType(Of HSSFPicture).Select(Function(p) CType(p.PictureData, IPictureData)), Enumerable.Empty(Of IPictureData))
                End If
                Return data.Select(Function(d) CType(New WorksheetImage(d.Data), WorksheetShape)).ToList()
            End Get
        End Property
    End Class

    Public Class WorksheetRowCollection
        Implements IEnumerable(Of WorksheetRow)
        Private ReadOnly _ws As Worksheet
        Friend Sub New(ws As Worksheet)
            _ws = ws
        End Sub
        Default Public ReadOnly Property Item(index As Integer) As WorksheetRow
            Get
                Return New WorksheetRow(_ws, index)
            End Get
        End Property
        ''' <summary>The rows that hold something, in order.</summary>
        Public Function GetEnumerator() As IEnumerator(Of WorksheetRow) Implements IEnumerable(Of WorksheetRow).GetEnumerator
            Dim s = _ws.X
            Return Enumerable.Range(s.FirstRowNum, Math.Max(0, s.LastRowNum - s.FirstRowNum + 1)).Where(Function(i) s.GetRow(i) IsNot Nothing).Select(Function(i) New WorksheetRow(_ws, i)).GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class WorksheetRow
        Public ReadOnly Property Worksheet As Worksheet
        Public ReadOnly Property Index As Integer
        Friend Sub New(ws As Worksheet, index As Integer)
            Worksheet = ws
            Me.Index = index
        End Sub
        Public ReadOnly Property Cells As WorksheetCellCollection
            Get
                Return New WorksheetCellCollection(Me)
            End Get
        End Property
        Public Function GetCellValue(column As Integer) As Object
            Return Cells(column).Value
        End Function
        Public Sub SetCellValue(column As Integer, value As Object)
            Cells(column).Value = value
        End Sub
    End Class

    Public Class WorksheetCellCollection
        Private ReadOnly _r As WorksheetRow
        Friend Sub New(r As WorksheetRow)
            _r = r
        End Sub
        Default Public ReadOnly Property Item(column As Integer) As WorksheetCell
            Get
                Return New WorksheetCell(_r.Worksheet, _r.Index, column)
            End Get
        End Property
    End Class

    Public Class WorksheetCellComment
        Public Property Text As String
    End Class

    Public Class WorksheetCell
        Public ReadOnly Property Worksheet As Worksheet
        Public ReadOnly Property RowIndex As Integer
        Public ReadOnly Property ColumnIndex As Integer
        Friend Sub New(ws As Worksheet, row As Integer, column As Integer)
            Worksheet = ws
            RowIndex = row
            ColumnIndex = column
        End Sub
        ''' <summary>The cell, or Nothing where the sheet holds none.</summary>
        Private ReadOnly Property C As ICell
            Get
                Return Worksheet.X.GetRow(RowIndex)?.GetCell(ColumnIndex)
            End Get
        End Property
        ''' <summary>Nothing for an empty cell, else a Double, String or Boolean (a formula gives its
        ''' last result).</summary>
        Public Property Value As Object
            Get
                Dim cell = C
                If cell Is Nothing Then Return Nothing
                Dim t = If(cell.CellType = CellType.Formula, cell.CachedFormulaResultType, cell.CellType)
                Select Case t
                    Case CellType.Numeric : Return cell.NumericCellValue
                    Case CellType.String : Return If(cell.StringCellValue = "", Nothing, cell.StringCellValue)
                    Case CellType.Boolean : Return cell.BooleanCellValue
                    Case CellType.Error : Return FormulaError.ForInt(cell.ErrorCellValue).String
                    Case Else : Return Nothing
                End Select
            End Get
            Set(v As Object)
                Dim row = If(Worksheet.X.GetRow(RowIndex), Worksheet.X.CreateRow(RowIndex))
                Dim cell = If(row.GetCell(ColumnIndex), row.CreateCell(ColumnIndex))
                If v Is Nothing Then
                    cell.SetBlank()
                ElseIf TypeOf v Is Boolean Then
                    cell.SetCellValue(CBool(v))
                ElseIf TypeOf v Is Date Then
                    cell.SetCellValue(CDate(v))
                ElseIf TypeOf v Is String OrElse Not IsNumeric(v) Then
                    cell.SetCellValue(Convert.ToString(v))
                Else
                    cell.SetCellValue(Convert.ToDouble(v))
                End If
            End Set
        End Property
        ''' <summary>Nothing where the cell has no comment.</summary>
        Public ReadOnly Property Comment As WorksheetCellComment
            Get
                Dim cm = C?.CellComment
                Return If(cm Is Nothing, Nothing, New WorksheetCellComment With {.Text = cm.String.String})
            End Get
        End Property
        ''' <summary>The value as the cell shows it.</summary>
        Public Function GetText() As String
            Return New DataFormatter().FormatCellValue(C, Worksheet.Workbook.X.GetCreationHelper().CreateFormulaEvaluator())
        End Function
        Public ReadOnly Property HasCellFormat As Boolean
            Get
                ' True only where the fill pattern is set; fonts, borders or number formats do not
                ' count here, whereas Infragistics reports any cell format.
                Return C IsNot Nothing AndAlso C.CellStyle.FillPattern <> FillPattern.NoFill
            End Get
        End Property
        Public ReadOnly Property CellFormat As WorksheetCellFormat
            Get
                ' Throws where the sheet holds no cell at this position, since C is then Nothing;
                ' Infragistics gives a format for any cell.
                Return New WorksheetCellFormat(C.CellStyle)
            End Get
        End Property
    End Class

    Public Class WorksheetCellFormat
        Public ReadOnly Property Fill As CellFill
        Friend Sub New(style As ICellStyle)
            Fill = New CellFillPattern(style)
        End Sub
    End Class

    Public MustInherit Class CellFill
    End Class

    Public Class CellFillPattern
        Inherits CellFill
        Private ReadOnly _s As ICellStyle
        Friend Sub New(style As ICellStyle)
            _s = style
        End Sub
        Public ReadOnly Property PatternStyle As FillPatternStyle
            Get
                Select Case _s.FillPattern
                    Case FillPattern.NoFill : Return FillPatternStyle.None
                    Case FillPattern.SolidForeground : Return FillPatternStyle.Solid
                    Case Else : Return FillPatternStyle.Other
                End Select
            End Get
        End Property
        ''' <summary>The colour a solid fill shows.</summary>
        Public ReadOnly Property BackgroundColorInfo As WorkbookColorInfo
            Get
                Return New WorkbookColorInfo(_s)
            End Get
        End Property
    End Class

    Public Class WorkbookColorInfo
        Private ReadOnly _s As ICellStyle
        Friend Sub New(style As ICellStyle)
            _s = style
        End Sub
        Public Function GetResolvedColor(workbook As Workbook) As Color
            Dim rgb As Byte()
            If TypeOf _s Is XSSFCellStyle Then
                rgb = DirectCast(_s, XSSFCellStyle).FillForegroundXSSFColor?.RGBWithTint
            Else
                rgb = DirectCast(workbook.X, HSSFWorkbook).GetCustomPalette().GetColor(_s.FillForegroundColor)?.RGB
            End If
            If rgb Is Nothing OrElse rgb.Length < 3 Then Return Color.Transparent
            Return Color.FromArgb(rgb(rgb.Length - 3), rgb(rgb.Length - 2), rgb(rgb.Length - 1))
        End Function
    End Class

    Public MustInherit Class WorksheetShape
    End Class

    Public Class WorksheetImage
        Inherits WorksheetShape
        Private ReadOnly _data As Byte()
        Friend Sub New(data As Byte())
            _data = data
        End Sub
        Public ReadOnly Property Image As Image
            Get
                Return Image.FromStream(New MemoryStream(_data))
            End Get
        End Property
    End Class
End Namespace

Namespace Infragistics.Documents.Excel.CalcEngine
    Public NotInheritable Class ExcelCalcValue
        ''' <summary>The date an Excel serial day number stands for in the workbook's date system;
        ''' Nothing where it stands for none.</summary>
        Public Shared Function ExcelDateToDateTime(workbook As Workbook, excelDate As Double) As Date?
            If Not DateUtil.IsValidExcelDate(excelDate) Then Return Nothing
            Return DateUtil.GetJavaDate(excelDate, workbook IsNot Nothing AndAlso workbook.Is1904)
        End Function
    End Class
End Namespace
