' AboutDialog's InitializeComponent, which no fragment holds (the constructor in AboutDialog.New calls it): written
' from the controls AboutDialog.vb, .designer and .Controls.Designer declare, wired to the handlers of the joined
' Lorrevan AboutDialog, AboutDialog.Actions (close, copy to clipboard, release borrowed licence) and showing its
' large-address-aware check. udsNetworkLicenses, which CopyToClipboard reads, is declared nowhere else. The three
' grids show the tables the load handler in AboutDialog.Load fills (UltraDataSource6/7/8: assemblies, platform modules,
' add-ons with their modules); its processor label and loading panel are declared here.
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinDataSource
Imports Infragistics.Win.UltraWinTabControl

Namespace Belritro.Simplebim.Developer.Desktop.Frame
Partial Public Class AboutDialog

    ''' <summary>
    ''' CopyToClipboard reads this table's Image, Expiration and Borrower columns by name, so those
    ''' column names must match the ones added in InitializeComponent.
    ''' </summary>
    Friend WithEvents udsNetworkLicenses As UltraDataSource
    Private LabelProcessorCaption, LabelProcessor, LabelLoading As UltraLabel
    Private PanelLoading As Panel

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.udsAssemblies = New UltraDataSource(Me.components) : Me.UltraDataSource6 = New UltraDataSource(Me.components)
        Me.udsModules = New UltraDataSource(Me.components) : Me.UltraDataSource7 = New UltraDataSource(Me.components)
        Me.udsAddons = New UltraDataSource(Me.components) : Me.UltraDataSource8 = New UltraDataSource(Me.components)
        Me.udsNetworkLicenses = New UltraDataSource(Me.components)
        For Each c As String In {"Image", "Expiration", "LicenseType", "Quantity"}
            Me.udsModules.Band.Columns.Add(c)
        Next
        For Each c As String In {"Module", "Image", "Quantity", "Expiration", "NetworkBorrower"}
            Me.udsAddons.Band.Columns.Add(c)
        Next
        For Each c As String In {"Image", "Expiration", "Borrower"}
            Me.udsNetworkLicenses.Band.Columns.Add(c)
        Next
        For Each c As String In {"Name", "Description", "Copyright", "Version"}
            Me.UltraDataSource6.Band.Columns.Add(c)
        Next
        For Each c As String In {"Guid", "Name", "LocalCodeBase", "CodeBase", "Copyright", "Version"}
            Me.UltraDataSource7.Band.Columns.Add(c)
        Next
        For Each c As String In {"Name", "LocalCodeBase", "Version", "Copyright"}
            Me.UltraDataSource8.Band.Columns.Add(c)
        Next
        Dim addonModules As New UltraDataBand("Modules")
        For Each c As String In {"Guid", "Name", "LocalCodeBase", "Version", "Copyright"}
            addonModules.Columns.Add(c)
        Next
        Me.UltraDataSource8.Band.ChildBands.Add(addonModules)

        ' Header: logos, application name, version, copyright and core/frame versions.
        Me.PanelTop = New Panel With {.Dock = DockStyle.Top, .Height = 96}
        Me.pbBelritro = New PictureBox With {.Dock = DockStyle.Right, .Width = 96, .SizeMode = PictureBoxSizeMode.Zoom}
        Me.upbApplication = New Infragistics.Win.UltraWinEditors.UltraPictureBox With {.Dock = DockStyle.Left, .Width = 96}
        Me.tlpAbout = New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 1, .RowCount = 5}
        Me.ulblApplication = New Infragistics.Win.FormattedLinkLabel.UltraFormattedLinkLabel With {.Dock = DockStyle.Fill, .Name = "ulblApplication"}
        Me.ulblApplicationVersion = NewLabel("ulblApplicationVersion", "")
        Me.ulblCopyright = NewLabel("ulblCopyright", "")
        Me.ulblCoreAndFrameVersions = NewLabel("ulblCoreAndFrameVersions", "")
        Me.ulblEnvironmentInfo = NewLabel("ulblEnvironmentInfo", "")
        Me.tlpAbout.Controls.AddRange(New Control() {Me.ulblApplication, Me.ulblApplicationVersion, Me.ulblCopyright, Me.ulblCoreAndFrameVersions, Me.ulblEnvironmentInfo})
        Me.PanelTop.Controls.AddRange(New Control() {Me.tlpAbout, Me.upbApplication, Me.pbBelritro})

        ' Licence page.
        Me.ulblLicenseInfo = NewLabel("ulblLicenseInfo", "")
        Me.ulblDeveloperMessage = NewLabel("ulblDeveloperMessage", "")
        Me.ulblLicenseDescription = NewLabel("ulblLicenseDescription", "")
        Me.ulblLicenseKeyLabel = NewLabel("ulblLicenseKeyLabel", "License key") : Me.ulblLicenseKey = NewLabel("ulblLicenseKey", "")
        Me.ulblLicenseHolderNameLabel = NewLabel("ulblLicenseHolderNameLabel", "Name") : Me.ulblLicenseHolderName = NewLabel("ulblLicenseHolderName", "")
        Me.ulblLicenseHolderCompanyLabel = NewLabel("ulblLicenseHolderCompanyLabel", "Company") : Me.ulblLicenseHolderCompany = NewLabel("ulblLicenseHolderCompany", "")
        Me.ulblLicenseHolderEMailLabel = NewLabel("ulblLicenseHolderEMailLabel", "E-mail") : Me.ulblLicenseHolderEMail = NewLabel("ulblLicenseHolderEMail", "")
        Me.ulblLicenseHolderPhoneLabel = NewLabel("ulblLicenseHolderPhoneLabel", "Phone") : Me.ulblLicenseHolderPhone = NewLabel("ulblLicenseHolderPhone", "")
        Me.ulblLicenseTypeLabel = NewLabel("ulblLicenseTypeLabel", "License type") : Me.ulblLicenseType = NewLabel("ulblLicenseType", "")
        Me.uchkBorrowNetworkLicense = New Infragistics.Win.UltraWinEditors.UltraCheckEditor With {.Name = "uchkBorrowNetworkLicense", .Text = "Borrow network license", .AutoSize = True}
        Me.cmdReleaseBorrowLicense = New Button With {.Name = "cmdReleaseBorrowLicense", .Text = "Release license", .AutoSize = True}
        Me.tlpLicense = New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .AutoScroll = True}
        Me.tlpLicense.Controls.Add(Me.ulblLicenseInfo) : Me.tlpLicense.SetColumnSpan(Me.ulblLicenseInfo, 2)
        Me.tlpLicense.Controls.Add(Me.ulblDeveloperMessage) : Me.tlpLicense.SetColumnSpan(Me.ulblDeveloperMessage, 2)
        Me.tlpLicense.Controls.Add(Me.ulblLicenseDescription) : Me.tlpLicense.SetColumnSpan(Me.ulblLicenseDescription, 2)
        Me.tlpLicense.Controls.AddRange(New Control() {Me.ulblLicenseKeyLabel, Me.ulblLicenseKey, Me.ulblLicenseHolderNameLabel, Me.ulblLicenseHolderName,
            Me.ulblLicenseHolderCompanyLabel, Me.ulblLicenseHolderCompany, Me.ulblLicenseHolderEMailLabel, Me.ulblLicenseHolderEMail,
            Me.ulblLicenseTypeLabel, Me.ulblLicenseType, Me.ulblLicenseHolderPhoneLabel, Me.ulblLicenseHolderPhone,
            Me.uchkBorrowNetworkLicense, Me.cmdReleaseBorrowLicense})
        For i As Integer = 0 To 9
            Me.tlpLicense.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Next

        ' System information page.
        Me.UltraLabel3 = NewLabel("UltraLabel3", "Memory") : Me.ulblMemory = NewLabel("ulblMemory", "")
        Me.UltraLabel4 = NewLabel("UltraLabel4", "Operating system") : Me.ulblOS = NewLabel("ulblOS", "")
        Me.UltraLabel5 = NewLabel("UltraLabel5", "Graphics cards") : Me.ulblGraphicsCardsValue = NewLabel("ulblGraphicsCardsValue", "")
        Me.ulblLargeAddressAwareLabel = NewLabel("ulblLargeAddressAwareLabel", "Large address aware") : Me.ulblLargeAddressAwareValue = NewLabel("ulblLargeAddressAwareValue", "")
        Me.ulblCurrentCulture = NewLabel("ulblCurrentCulture", "Current culture") : Me.ulblCurrentCultureValue = NewLabel("ulblCurrentCultureValue", "")
        Me.LabelProcessorCaption = NewLabel("LabelProcessorCaption", "Processor") : Me.LabelProcessor = NewLabel("LabelProcessor", "")
        Me.tlpSystemInformation = New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .AutoScroll = True}
        Me.tlpSystemInformation.Controls.AddRange(New Control() {Me.UltraLabel3, Me.ulblMemory, Me.UltraLabel4, Me.ulblOS, Me.UltraLabel5, Me.ulblGraphicsCardsValue,
            Me.ulblLargeAddressAwareLabel, Me.ulblLargeAddressAwareValue, Me.ulblCurrentCulture, Me.ulblCurrentCultureValue,
            Me.LabelProcessorCaption, Me.LabelProcessor})

        ' Grids of assemblies, modules and add-ons.
        Me.ugAssemblies = New Infragistics.Win.UltraWinGrid.UltraGrid With {.Dock = DockStyle.Fill, .Name = "ugAssemblies", .DataSource = Me.UltraDataSource6}
        Me.ugModules = New Infragistics.Win.UltraWinGrid.UltraGrid With {.Dock = DockStyle.Fill, .Name = "ugModules", .DataSource = Me.UltraDataSource7}
        Me.ugAddons = New Infragistics.Win.UltraWinGrid.UltraGrid With {.Dock = DockStyle.Fill, .Name = "ugAddons", .DataSource = Me.UltraDataSource8}

        ' Third-party panel.
        Me.panel3rdParty = New Panel With {.Dock = DockStyle.Bottom, .Height = 48}
        Me.pb3rdPartyLogo = New PictureBox With {.Dock = DockStyle.Left, .Width = 48, .SizeMode = PictureBoxSizeMode.Zoom}
        Me.ulbl3rdPatryName = NewLabel("ulbl3rdPatryName", "") : Me.ulbl3rdPartyVersion = NewLabel("ulbl3rdPartyVersion", "")
        Me.ulbl3rdPartyVersion.Dock = DockStyle.Bottom
        Me.panel3rdParty.Controls.AddRange(New Control() {Me.ulbl3rdPatryName, Me.ulbl3rdPartyVersion, Me.pb3rdPartyLogo})

        ' Tabs.
        Me.utcInfo = New UltraTabControl With {.Dock = DockStyle.Fill, .Name = "utcInfo"}
        Me.UltraTabSharedControlsPage1 = New UltraTabSharedControlsPage()
        Me.utcInfo.SharedControlsPage = Me.UltraTabSharedControlsPage1
        Me.UltraTabPageControl1 = AddPage("License", "License", Me.tlpLicense)
        Me.UltraTabPageControl2 = AddPage("System", "System information", Me.tlpSystemInformation)
        Me.UltraTabPageControl3 = AddPage("Assemblies", "Assemblies", Me.ugAssemblies)
        Me.UltraTabPageControl4 = AddPage("Modules", "Modules", Me.ugModules)
        Me.UltraTabPageControl5 = AddPage("Addons", "Add-ons", Me.ugAddons)
        Me.PanelLicense = New Panel With {.Dock = DockStyle.Fill}
        Me.PanelLicense.Controls.AddRange(New Control() {Me.utcInfo, Me.panel3rdParty})

        ' Buttons.
        Me.Panel1 = New Panel With {.Dock = DockStyle.Bottom, .Height = 36}
        Me.UltraLabel1 = NewLabel("UltraLabel1", "") : Me.UltraLabel2 = NewLabel("UltraLabel2", "")
        Me.ucmdCopy = New UltraButton With {.Name = "ucmdCopy", .Text = "Copy", .Dock = DockStyle.Right, .Width = 90}
        Me.ucmdClose = New UltraButton With {.Name = "ucmdClose", .Text = "Close", .Dock = DockStyle.Right, .Width = 90, .DialogResult = DialogResult.Cancel}
        Me.Panel1.Controls.AddRange(New Control() {Me.UltraLabel1, Me.UltraLabel2, Me.ucmdCopy, Me.ucmdClose})

        Me.PanelLoading = New Panel With {.Dock = DockStyle.Fill}
        Me.LabelLoading = NewLabel("LabelLoading", "Loading...")
        Me.PanelLoading.Controls.Add(Me.LabelLoading)
        Me.PanelMain = New Panel With {.Dock = DockStyle.Fill}
        Me.tlpMain = New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 1, .RowCount = 1}
        Me.tlpMain.Controls.Add(Me.PanelLicense)
        Me.PanelMain.Controls.Add(Me.tlpMain)
        Me.PanelMain.Controls.Add(Me.PanelLoading)
        Me.PanelLoading.BringToFront()

        AddHandler Me.ucmdClose.Click, AddressOf Me.CloseButton_Click
        AddHandler Me.ucmdCopy.Click, AddressOf Me.CopyToClipboard
        AddHandler Me.cmdReleaseBorrowLicense.Click, AddressOf Me.ReleaseBorrowLicense

        Me.Name = "AboutDialog"
        Me.ClientSize = New Size(600, 480)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.CancelButton = Me.ucmdClose
        Me.Controls.AddRange(New Control() {Me.PanelMain, Me.Panel1, Me.PanelTop})
        Me.ulblLargeAddressAwareValue.Text = Me.IsApplicationLargeAddressAware().ToString()
    End Sub

    ''' <summary>
    ''' Labels size to their text, which lets the AutoSize rows of the layout tables fit them.
    ''' </summary>
    Private Shared Function NewLabel(name As String, text As String) As UltraLabel
        Return New UltraLabel With {.Name = name, .Text = text, .AutoSize = True}
    End Function

    ''' <summary>
    ''' Returns the new tab's page, which holds the given content control.
    ''' </summary>
    Private Function AddPage(key As String, text As String, content As Control) As UltraTabPageControl
        Dim tab As UltraTab = Me.utcInfo.Tabs.Add(key, text)
        tab.TabPage.Controls.Add(content)
        Return tab.TabPage
    End Function

End Class
End Namespace
