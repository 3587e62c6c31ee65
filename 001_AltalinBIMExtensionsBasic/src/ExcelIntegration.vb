' Adds an Excel export to the host platform through IExtension, whose identity and display members
' describe the extension. Launch goes on only when the host is an Engine and otherwise shows an
' error. StartExcelExporter shows frmExcelExtension, picks the Aspose file format from the chosen
' file name, and passes the form's choices to ExcelExporter.Export. It then reports the result and
' offers to open the file.
Imports Altalin.v5.Platform.Interfaces

Public Class ExcelIntegration
  Implements IExtension

  Private Const LICENSE_OPT_EXCEL_INTEGRATION As Integer = 4

#Region "Methods"

  Public Function Activate(ByRef MainLicense As Altalin.v5.Platform.Configuration.License) As Boolean Implements IExtension.Activate
    Return True
  End Function

  Public Function Description(Locale As String) As String Implements IExtension.Description
    Return "Export object groups into Excel"
  End Function

  Public ReadOnly Property DeveloperKey As String Implements IExtension.DeveloperKey
    Get
      Return "YOUR_DEVELOPER_KEY"
    End Get
  End Property

  Public ReadOnly Property Enabled As Boolean Implements IExtension.Enabled
    Get
      Return True
    End Get
  End Property

  Public ReadOnly Property GUID As String Implements IExtension.GUID
    Get
      Return "be1f3037-7712-4be2-86d6-19ef81bf67a1"
    End Get
  End Property

  Public ReadOnly Property Icon As System.Drawing.Icon Implements IExtension.Icon
    Get
      Return My.Resources.MsExcel
    End Get
  End Property

  Public Function Name(Locale As String) As String Implements IExtension.Name
    Return "Export Groups to Excel"
  End Function

  Public ReadOnly Property ProductName As String Implements IExtension.ProductName
    Get
      Return "ExcelExtension"
    End Get
  End Property

  Public Function GetForm(host As Object) As Form Implements IExtension.GetForm
    Return Nothing
  End Function

  Public Sub Launch(ByRef Host As Object) Implements IExtension.Launch
    ' Host arrives as Object, so this type test guards the conversion to Engine.Engine that
    ' StartExcelExporter needs.
    If Not (TypeOf Host Is Engine.Engine) Then
      MsgBox(My.Resources.UIStrings.QTO00017, MsgBoxStyle.Critical, "Altalin")
    Else
      StartExcelExporter(Host)
    End If
  End Sub

#End Region

#Region "Private Methods"

  Private Sub StartExcelExporter(voEngine As Engine.Engine)
    'Check if user has license to perform the operation and start the Excel integration
    If CheckLicenseOrTrialPeriod(voEngine) Then

      Using frm As New frmExcelExtension(voEngine)
        ' The export runs only when the dialog closes with OK; the Using block disposes the form
        ' either way.
        If frm.ShowDialog = DialogResult.OK Then
          'Selected objects to export
          'Start exporting process
          Dim ExcelExporter As New ExcelExporter(voEngine)
          Dim FileType As Aspose.Cells.FileFormatType
          ' The last three characters of the name, upper-cased, pick the format: "report.xls"
          ' gives Excel97To2003, while "report.xlsx" ends in "LSX" and gets Excel2007Xlsx, like
          ' any other extension.
          If UCase(Microsoft.VisualBasic.Right(frm.FileName, 3)) = "XLS" Then
            FileType = Aspose.Cells.FileFormatType.Excel97To2003
          Else
            FileType = Aspose.Cells.FileFormatType.Excel2007Xlsx
          End If

          Dim fileOk As Boolean = ExcelExporter.Export(frm.FileName, frm.LocationAttributeID, frm.ObjectTypeAttributes, frm.WriteFlags, frm.WriteObjectTypes, frm.WriteComments, FileType)
          If Not fileOk Then
            MsgBox(My.Resources.UIStrings.EXC00002, MsgBoxStyle.Critical, voEngine.ApplicationDisplayName)
          Else
            Dim openExcel As MsgBoxResult
            openExcel = MsgBox(My.Resources.UIStrings.EXC00003, MsgBoxStyle.YesNo, voEngine.ApplicationDisplayName)
            If openExcel = MsgBoxResult.Yes Then
              Try
                ' Process.Start opens the file with the program the shell links to its extension;
                ' any exception becomes a warning instead of ending the export.
                System.Diagnostics.Process.Start(frm.FileName)
              Catch ex As Exception
                MsgBox("Opening the file in Excel failed. Please make sure you have Excel installed and try opening the file directly from Excel.", MsgBoxStyle.Exclamation, voEngine.ApplicationDisplayName)
              End Try
            End If
          End If

          ' Layout is saved only after an OK dialog, so a cancelled form keeps its earlier layout.
          Altalin.v5.Platform.Configuration.Settings.Helper.PersistFormLayout(frm)
          ExcelExporter = Nothing
        End If
      End Using

    End If
  End Sub

  ''' <summary>
  ''' Returns True for every engine, so StartExcelExporter always goes on to show the form.
  ''' </summary>
  Private Function CheckLicenseOrTrialPeriod(ByVal voEngine As Engine.Engine) As Boolean
    Return True
  End Function

#End Region

End Class
