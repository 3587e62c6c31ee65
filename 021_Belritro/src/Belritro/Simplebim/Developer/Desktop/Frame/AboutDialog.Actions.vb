' Handles the About dialog's actions: releasing or returning a license, closing, copying the shown
' license and module details to the clipboard as text, testing one bit in the application's own
' .exe file, and showing HTML messages. The release handler only sets a flag and closes the
' dialog, so whoever opened the dialog reads ReleaseLicenseRequested afterwards. InitLang decides
' whether HTML messages open a dialog or are only traced.
#Region "Imports"

Imports Belritro.Lorrevan.Developer.Desktop.Common
Imports System.IO
Imports Infragistics.Win.UltraWinDataSource

#End Region

Namespace Belritro.Simplebim.Developer.Desktop.Frame
Partial Public Class AboutDialog
	Inherits Form

	#Region "Fields"
	''' <summary>
	''' True only after the user confirms the release prompt; read through ReleaseLicenseRequested
	''' once the dialog has closed.
	''' </summary>
	Private _releaseLicenseRequested As Boolean
	Private _encodedLicenseKey As String
	Private _isLicenseBorrowed As Boolean
	''' <summary>
	''' Set instead of prompting when the license is borrowed.
	''' </summary>
	Private _returnBorrowedLicense As Boolean
	Private _isNetworkLicense As Boolean
	''' <summary>
	''' When True, ShowHtmlInformation skips the dialog and only writes a trace line.
	''' </summary>
	Private _initLang As Boolean
	#End Region

	#Region "Properties"
	Friend Property EncodedLicenseKey() As String
		Get
			Return Me._encodedLicenseKey
		End Get
		Set(value As String)
			Me._encodedLicenseKey = value
		End Set
	End Property

	Friend ReadOnly Property ReleaseLicenseRequested() As Boolean
		Get
			Return _releaseLicenseRequested
		End Get
	End Property

	Friend Property InitLang() As Boolean
		Get
			Return Me._initLang
		End Get
		Set(value As Boolean)
			Me._initLang = value
		End Set
	End Property
	#End Region

	#Region "Methods"

	''' <summary>
	''' A borrowed license is returned without a prompt; otherwise release is flagged only on Yes.
	''' The flag is set before Close so that it holds when the dialog returns.
	''' </summary>
	Private Sub ReleaseBorrowLicense(sender As Object, e As EventArgs)
		If _isLicenseBorrowed Then
			_returnBorrowedLicense = True
			Close()
			Return
		End If
		If Messages.ShowYesNoQuestion(cmdReleaseBorrowLicense.Text, _encodedLicenseKey, Me) = Windows.Forms.DialogResult.Yes Then
			_releaseLicenseRequested = True
			Close()
		End If
	End Sub

	Private Sub CloseButton_Click(sender As Object, e As EventArgs)
		Close()
	End Sub

	''' <summary>
	''' Builds a plain-text report from the label texts and the rows of the three data sources, in
	''' that order, then puts it on the clipboard.
	''' </summary>
	Private Sub CopyToClipboard(sender As Object, e As EventArgs)
		Dim s As String

		s = "About " & _productName & Environment.NewLine
		s = s & "Developer: " & ulblDeveloperMessage.Text & Environment.NewLine
		s = s & "Description: " & ulblLicenseDescription.Text & Environment.NewLine
		s = s & Environment.NewLine

		s = s & "License Key: " & ulblLicenseKey.Text & Environment.NewLine
		s = s & "Entity: " & ulblLicenseHolderName.Text & Environment.NewLine
		s = s & "Company: " & ulblLicenseHolderCompany.Text & Environment.NewLine
		s = s & "E-Mail: " & ulblLicenseHolderEMail.Text & Environment.NewLine
		s = s & "Phone: " & ulblLicenseHolderPhone.Text & Environment.NewLine
		s = s & "License Type: " & ulblLicenseType.Text & Environment.NewLine
		s = s & "Type: " & ulblLicenseTypeLabel.Text & Environment.NewLine
		s = s & Environment.NewLine

		s = s & vbTab & ulblLicenseKeyLabel.Text & Environment.NewLine
		s = s & vbTab & ulblLicenseHolderNameLabel.Text & Environment.NewLine
		s = s & vbTab & ulblLicenseHolderCompanyLabel.Text & Environment.NewLine
		' The e-mail label line appears only for network licenses.
		If _isNetworkLicense Then
			s = s & vbTab & ulblLicenseHolderEMailLabel.Text & Environment.NewLine
		End If
		s = s & vbTab & ulblLicenseHolderPhoneLabel.Text & Environment.NewLine
		s = s & Environment.NewLine

		s = s & "Modules" & Environment.NewLine
		For Each row As UltraDataRow In udsModules.Rows
			' Each module row becomes one line of tab-separated fields: Image, Expiration,
			' LicenseType, Quantity.
			s = s & String.Format("{0}{1}{2}{1}{3}{1}{4}{5}", row("Image"), vbTab, row("Expiration"), row("LicenseType"), row("Quantity"), Environment.NewLine)
		Next
		s = s & Environment.NewLine

		s = s & "Add-ons" & Environment.NewLine
		For Each row As UltraDataRow In udsAddons.Rows
			s = s & String.Format("{0}{1}{2}{1}{3}{1}{4}{1}{5}{6}", row("Module"), vbTab, row("Image"), row("Quantity"), row("Expiration"), row("NetworkBorrower"), Environment.NewLine)
		Next
		s = s & Environment.NewLine

		s = s & "Network Licenses" & Environment.NewLine
		For Each row As UltraDataRow In udsNetworkLicenses.Rows
			s = s & String.Format("{0}{1}{2}{1}{3}{4}", row("Image"), vbTab, row("Expiration"), row("Borrower"), Environment.NewLine)
		Next

		Clipboard.SetText(s)
		MsgBox("Information has been copied to the clipboard.", MsgBoxStyle.Information, _productName)
	End Sub

	''' <summary>
	''' Any failure to open or read the file yields False rather than an exception, including a
	''' stream too short for the reads below.
	''' </summary>
	Private Function IsApplicationLargeAddressAware() As Boolean
		Try
			Using fileStream As FileStream = File.OpenRead(String.Format("{0}\{1}.exe", My.Application.Info.DirectoryPath, My.Application.Info.AssemblyName))
				Return IsLargeAddressAware(fileStream)
			End Using
		Catch ex As Exception
			Return False
		End Try
	End Function

	''' <summary>
	''' Reads a 16-bit value at offset 0, which must be 23117. It then reads a 32-bit offset at byte
	''' 60, jumps there, and requires 17744. Next it skips 18 bytes and tests bit value 32 of the
	''' following 16-bit word. For example, an offset of 128 leaves the position at 132 after that
	''' check, so the word is read at byte 150. Any mismatch gives False.
	''' </summary>
	Private Function IsLargeAddressAware(stream As Stream) As Boolean
		Dim result As Boolean
		Dim reader As BinaryReader = New BinaryReader(stream)
		Dim headerOffset As Integer

		If reader.ReadUInt16() = 23117 Then
			reader.BaseStream.Position = 60L
			headerOffset = reader.ReadInt32()
			reader.BaseStream.Position = headerOffset
			If reader.ReadInt32() = 17744 Then
				reader.BaseStream.Position = reader.BaseStream.Position + 18L
				result = (reader.ReadUInt16() And 32) = 32
			Else
				result = False
			End If
		Else
			result = False
		End If

		Return result
	End Function

	Private Sub ShowHtmlInformation(title As String, htmlText As String)
		If Not _initLang Then
			ShowHtmlDialog(title, htmlText, Me)
		End If
		' The trace line is written whether or not the dialog was shown.
		Trace.WriteLine(String.Format("{0}: {1}", title, htmlText))
	End Sub

	#End Region

End Class
End Namespace
