' Stand-in for Aspose.Cells (a paid library, not to be used): the workbook and sheet types and the
' enumerations part 001 names. A workbook hands its cells on to an NPOI workbook: HSSF for the
' 97-2003 (.xls) format, XSSF for the 2007 (.xlsx) format.
Imports System.IO
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel
Imports NPOI.XSSF.UserModel

Namespace Aspose.Cells
    Public Enum FileFormatType
        Excel97To2003
        Excel2007Xlsx
    End Enum

    Public Enum BackgroundType
        None
        Solid
    End Enum

    Public Enum TextAlignmentType
        Left
        Center
        Right
        Bottom
    End Enum

    Public Enum CellBorderType
        None
        Thin
    End Enum

    Public Class Workbook
        Public Sub New(format As FileFormatType)
            FileFormat = format
            Document = If(format = FileFormatType.Excel97To2003, New HSSFWorkbook(), CType(New XSSFWorkbook(), IWorkbook))
        End Sub
        Public ReadOnly Property FileFormat As FileFormatType
        ''' <summary>The NPOI workbook, in the format given at creation, that holds the sheets and cells.</summary>
        Public ReadOnly Property Document As IWorkbook

        Public Sub Save(fileName As String, format As FileFormatType)
            If format <> FileFormat Then Throw New NotSupportedException("A workbook is saved in the format it was created in.")
            Using s = File.Create(fileName)
                Document.Write(s)
            End Using
        End Sub
    End Class

    Public Class Worksheet
        Public Sub New(sheet As ISheet)
            Me.Sheet = sheet
        End Sub
        ''' <summary>The NPOI sheet that holds the cells.</summary>
        Public ReadOnly Property Sheet As ISheet
        Public Property Name As String
            Get
                Return Sheet.SheetName
            End Get
            Set(value As String)
                Sheet.Workbook.SetSheetName(Sheet.Workbook.GetSheetIndex(Sheet), value)
            End Set
        End Property
    End Class
End Namespace
