' Stand-in for the control vendor's Excel document classes (Infragistics.Documents.Excel):
' workbooks, sheets, rows and cells, read and written by ClosedXML (.xlsx/.xlsm/.xltx/.xltm).
' Row and cell indexes are zero-based, as the callers use them.
Imports System.IO
Imports ClosedXML.Excel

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
        Friend ReadOnly X As XLWorkbook
        Public ReadOnly Property Worksheets As WorksheetCollection
        Public ReadOnly Property CurrentFormat As WorkbookFormat

        Private Sub New(x As XLWorkbook, format As WorkbookFormat)
            Me.X = x
            CurrentFormat = format
            Worksheets = New WorksheetCollection(Me)
        End Sub
        Public Sub New()
            Me.New(New XLWorkbook(), WorkbookFormat.Excel2007)
        End Sub

        Public Shared Function Load(stream As Stream, Optional options As Object = Nothing) As Workbook
            Return New Workbook(New XLWorkbook(stream), WorkbookFormat.Excel2007)
        End Function
        Public Shared Function Load(fileName As String, Optional options As Object = Nothing) As Workbook
            Dim f As WorkbookFormat
            Select Case Path.GetExtension(fileName).ToLowerInvariant()
                Case ".xltx" : f = WorkbookFormat.Excel2007Template
                Case ".xlsm" : f = WorkbookFormat.Excel2007MacroEnabled
                Case ".xltm" : f = WorkbookFormat.Excel2007MacroEnabledTemplate
                Case Else : f = WorkbookFormat.Excel2007
            End Select
            Return New Workbook(New XLWorkbook(fileName), f)
        End Function
        Public Sub SetCurrentFormat(format As WorkbookFormat)
            _CurrentFormat = format
        End Sub
        Public Sub Save(fileName As String, Optional options As Object = Nothing)
            X.SaveAs(fileName)
        End Sub
        Public Sub Save(stream As Stream, Optional options As Object = Nothing)
            X.SaveAs(stream)
        End Sub
    End Class

    Public Class WorksheetCollection
        Implements IEnumerable(Of Worksheet)
        Private ReadOnly _wb As Workbook
        Friend Sub New(wb As Workbook)
            _wb = wb
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _wb.X.Worksheets.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(name As String) As Worksheet
            Get
                Return New Worksheet(_wb, _wb.X.Worksheet(name))
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As Worksheet
            Get
                Return New Worksheet(_wb, _wb.X.Worksheet(index + 1))
            End Get
        End Property
        Public Function Exists(name As String) As Boolean
            Return _wb.X.Worksheets.Contains(name)
        End Function
        Public Function Add(name As String) As Worksheet
            Return New Worksheet(_wb, _wb.X.Worksheets.Add(name))
        End Function
        Public Function GetEnumerator() As IEnumerator(Of Worksheet) Implements IEnumerable(Of Worksheet).GetEnumerator
            Return _wb.X.Worksheets.Select(Function(s) New Worksheet(_wb, s)).GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class Worksheet
        Friend ReadOnly X As IXLWorksheet
        Public ReadOnly Property Workbook As Workbook
        Public ReadOnly Property Rows As WorksheetRowCollection
        Friend Sub New(wb As Workbook, x As IXLWorksheet)
            Workbook = wb
            Me.X = x
            Rows = New WorksheetRowCollection(Me)
        End Sub
        Public Property Name As String
            Get
                Return X.Name
            End Get
            Set(value As String)
                X.Name = value
            End Set
        End Property
        ''' <summary>The sheet's pictures.</summary>
        Public ReadOnly Property Shapes As IEnumerable(Of WorksheetShape)
            Get
                Return X.Pictures.Select(Function(p) CType(New WorksheetImage(p), WorksheetShape)).ToList()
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
            Return _ws.X.RowsUsed().Select(Function(r) New WorksheetRow(_ws, r.RowNumber() - 1)).GetEnumerator()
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
                Return New WorksheetCell(_r.Worksheet, _r.Worksheet.X.Cell(_r.Index + 1, column + 1))
            End Get
        End Property
    End Class

    Public Class WorksheetCellComment
        Public Property Text As String
    End Class

    Public Class WorksheetCell
        Private ReadOnly _c As IXLCell
        Public ReadOnly Property Worksheet As Worksheet
        Friend Sub New(ws As Worksheet, c As IXLCell)
            Worksheet = ws
            _c = c
        End Sub
        Public ReadOnly Property RowIndex As Integer
            Get
                Return _c.Address.RowNumber - 1
            End Get
        End Property
        Public ReadOnly Property ColumnIndex As Integer
            Get
                Return _c.Address.ColumnNumber - 1
            End Get
        End Property
        ''' <summary>Nothing for an empty cell, else a Double, String, Boolean or Date.</summary>
        Public Property Value As Object
            Get
                Dim v = _c.Value
                Select Case v.Type
                    Case XLDataType.Blank : Return Nothing
                    Case XLDataType.Number : Return v.GetNumber()
                    Case XLDataType.Boolean : Return v.GetBoolean()
                    Case XLDataType.DateTime : Return v.GetDateTime()
                    Case XLDataType.TimeSpan : Return v.GetTimeSpan()
                    Case Else : Return v.ToString()
                End Select
            End Get
            Set(value As Object)
                _c.Value = XLCellValue.FromObject(value)
            End Set
        End Property
        ''' <summary>Nothing where the cell has no comment.</summary>
        Public ReadOnly Property Comment As WorksheetCellComment
            Get
                If Not _c.HasComment Then Return Nothing
                Return New WorksheetCellComment With {.Text = _c.GetComment().Text}
            End Get
        End Property
        Public Function GetText() As String
            Return _c.GetFormattedString()
        End Function
        Public ReadOnly Property HasCellFormat As Boolean
            Get
                Return _c.Style.Fill.PatternType <> XLFillPatternValues.None
            End Get
        End Property
        Public ReadOnly Property CellFormat As WorksheetCellFormat
            Get
                Return New WorksheetCellFormat(_c.Style.Fill)
            End Get
        End Property
    End Class

    Public Class WorksheetCellFormat
        Public ReadOnly Property Fill As CellFill
        Friend Sub New(f As IXLFill)
            Fill = New CellFillPattern(f)
        End Sub
    End Class

    Public MustInherit Class CellFill
    End Class

    Public Class CellFillPattern
        Inherits CellFill
        Private ReadOnly _f As IXLFill
        Friend Sub New(f As IXLFill)
            _f = f
        End Sub
        Public ReadOnly Property PatternStyle As FillPatternStyle
            Get
                Select Case _f.PatternType
                    Case XLFillPatternValues.None : Return FillPatternStyle.None
                    Case XLFillPatternValues.Solid : Return FillPatternStyle.Solid
                    Case Else : Return FillPatternStyle.Other
                End Select
            End Get
        End Property
        ''' <summary>The colour a solid fill shows.</summary>
        Public ReadOnly Property BackgroundColorInfo As WorkbookColorInfo
            Get
                Return New WorkbookColorInfo(_f.BackgroundColor)
            End Get
        End Property
    End Class

    Public Class WorkbookColorInfo
        Private ReadOnly _c As XLColor
        Friend Sub New(c As XLColor)
            _c = c
        End Sub
        Public Function GetResolvedColor(workbook As Workbook) As Color
            If _c.ColorType = XLColorType.Theme Then Return workbook.X.Theme.ResolveThemeColor(_c.ThemeColor).Color
            Return _c.Color
        End Function
    End Class

    Public MustInherit Class WorksheetShape
    End Class

    Public Class WorksheetImage
        Inherits WorksheetShape
        Private ReadOnly _p As Drawings.IXLPicture
        Friend Sub New(p As Drawings.IXLPicture)
            _p = p
        End Sub
        Public ReadOnly Property Image As Image
            Get
                _p.ImageStream.Position = 0
                Return Image.FromStream(_p.ImageStream)
            End Get
        End Property
    End Class
End Namespace

Namespace Infragistics.Documents.Excel.CalcEngine
    Public NotInheritable Class ExcelCalcValue
        ''' <summary>The date an Excel serial day number stands for in the workbook's date system;
        ''' Nothing where it stands for none.</summary>
        Public Shared Function ExcelDateToDateTime(workbook As Workbook, excelDate As Double) As Date?
            If excelDate < 0 OrElse excelDate >= 2958466 Then Return Nothing
            If workbook IsNot Nothing AndAlso workbook.X.Use1904DateSystem Then Return New Date(1904, 1, 1).AddDays(excelDate)
            ' Excel counts a 29 February 1900 that never was.
            Return Date.FromOADate(If(excelDate < 61, excelDate + 1, excelDate))
        End Function
    End Class
End Namespace
