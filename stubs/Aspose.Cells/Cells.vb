' Stand-in for Aspose.Cells (a paid library, not to be used): the workbook and sheet types and the
' enumerations part 001 names. A workbook hands its cells on to a ClosedXML workbook, which writes
' the 2007 (.xlsx) format only.
Imports ClosedXML.Excel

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
        End Sub
        Public ReadOnly Property FileFormat As FileFormatType
        ''' <summary>The ClosedXML workbook that holds the sheets and cells.</summary>
        Public ReadOnly Property Document As New XLWorkbook

        Public Sub Save(fileName As String, format As FileFormatType)
            If format = FileFormatType.Excel97To2003 Then
                Throw New NotSupportedException("The Excel 97-2003 format cannot be written: ClosedXML writes .xlsx only.")
            End If
            Document.SaveAs(fileName)
        End Sub
    End Class

    Public Class Worksheet
        Public Sub New(sheet As IXLWorksheet)
            Me.Sheet = sheet
        End Sub
        ''' <summary>The ClosedXML sheet that holds the cells.</summary>
        Public ReadOnly Property Sheet As IXLWorksheet
        Public Property Name As String
            Get
                Return Sheet.Name
            End Get
            Set(value As String)
                Sheet.Name = value
            End Set
        End Property
    End Class
End Namespace
