Namespace Belritro.Simplebim.Developer.Desktop.Frame
Partial Class AboutDialog
    Inherits System.Windows.Forms.Form

    Private WithEvents uchkBorrowNetworkLicense As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private WithEvents ulblLicenseKey As Infragistics.Win.Misc.UltraLabel
    Private WithEvents ulblLicenseKeyLabel As Infragistics.Win.Misc.UltraLabel
    Private WithEvents ulblLicenseHolderCompany As Infragistics.Win.Misc.UltraLabel
    Private WithEvents ulblLicenseHolderCompanyLabel As Infragistics.Win.Misc.UltraLabel
    Private WithEvents ulblLicenseHolderName As Infragistics.Win.Misc.UltraLabel
    Private WithEvents ulblLicenseHolderNameLabel As Infragistics.Win.Misc.UltraLabel
    Private WithEvents ulblLicenseTypeLabel As Infragistics.Win.Misc.UltraLabel
    Private WithEvents ulblLicenseType As Infragistics.Win.Misc.UltraLabel
    Private WithEvents ulblDeveloperMessage As Infragistics.Win.Misc.UltraLabel
    Private WithEvents ulblLicenseDescription As Infragistics.Win.Misc.UltraLabel
    Private WithEvents cmdReleaseBorrowLicense As System.Windows.Forms.Button
    Private WithEvents ulblLicenseHolderEMailLabel As Infragistics.Win.Misc.UltraLabel
    Private WithEvents ulblLicenseHolderPhoneLabel As Infragistics.Win.Misc.UltraLabel
    Private WithEvents ulblLicenseHolderEMail As Infragistics.Win.Misc.UltraLabel
    Private WithEvents ulblLicenseHolderPhone As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraTabPageControl5 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents ugAddons As Infragistics.Win.UltraWinGrid.UltraGrid
    Private WithEvents UltraDataSource8 As Infragistics.Win.UltraWinDataSource.UltraDataSource
    Friend WithEvents UltraTabPageControl4 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents ugModules As Infragistics.Win.UltraWinGrid.UltraGrid
    Private WithEvents UltraDataSource7 As Infragistics.Win.UltraWinDataSource.UltraDataSource
    Private WithEvents ugAssemblies As Infragistics.Win.UltraWinGrid.UltraGrid
    Private WithEvents UltraDataSource6 As Infragistics.Win.UltraWinDataSource.UltraDataSource
    Friend WithEvents tlpSystemInformation As System.Windows.Forms.TableLayoutPanel
    Private WithEvents ulblMemory As Infragistics.Win.Misc.UltraLabel
    Private WithEvents UltraLabel3 As Infragistics.Win.Misc.UltraLabel
    Private WithEvents UltraLabel4 As Infragistics.Win.Misc.UltraLabel
    Private WithEvents ulblOS As Infragistics.Win.Misc.UltraLabel
    Private WithEvents UltraLabel5 As Infragistics.Win.Misc.UltraLabel
    Private WithEvents ulblLargeAddressAwareLabel As Infragistics.Win.Misc.UltraLabel
    Private WithEvents ulblLargeAddressAwareValue As Infragistics.Win.Misc.UltraLabel
    Private WithEvents ulblGraphicsCardsValue As Infragistics.Win.Misc.UltraLabel
    Private WithEvents ulblCurrentCulture As Infragistics.Win.Misc.UltraLabel
    Private WithEvents ulblCurrentCultureValue As Infragistics.Win.Misc.UltraLabel
    Private WithEvents upbApplication As Infragistics.Win.UltraWinEditors.UltraPictureBox
    Private WithEvents UltraLabel1 As Infragistics.Win.Misc.UltraLabel
    Private WithEvents ulblApplicationVersion As Infragistics.Win.Misc.UltraLabel
    Private WithEvents ucmdClose As Infragistics.Win.Misc.UltraButton

    Private WithEvents ulblCopyright As Infragistics.Win.Misc.UltraLabel
    Private WithEvents ulblEnvironmentInfo As Infragistics.Win.Misc.UltraLabel
    Private WithEvents ucmdCopy As Infragistics.Win.Misc.UltraButton
    Private WithEvents ulblCoreAndFrameVersions As Infragistics.Win.Misc.UltraLabel
    Private WithEvents tlpAbout As System.Windows.Forms.TableLayoutPanel
    Private WithEvents PanelTop As System.Windows.Forms.Panel
    Private WithEvents ulblApplication As Infragistics.Win.FormattedLinkLabel.UltraFormattedLinkLabel
    Private WithEvents PanelLicense As System.Windows.Forms.Panel
    Private WithEvents ulblLicenseInfo As Infragistics.Win.Misc.UltraLabel
    Private WithEvents PanelMain As System.Windows.Forms.Panel
    Private WithEvents tlpMain As System.Windows.Forms.TableLayoutPanel
    Private WithEvents utcInfo As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Private WithEvents UltraTabSharedControlsPage1 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
    Private WithEvents panel3rdParty As System.Windows.Forms.Panel
    Private WithEvents ulbl3rdPatryName As Infragistics.Win.Misc.UltraLabel
    Private WithEvents pb3rdPartyLogo As System.Windows.Forms.PictureBox
    Private WithEvents ulbl3rdPartyVersion As Infragistics.Win.Misc.UltraLabel
    Private WithEvents Panel1 As System.Windows.Forms.Panel
    Private WithEvents UltraLabel2 As Infragistics.Win.Misc.UltraLabel
    Private WithEvents pbBelritro As System.Windows.Forms.PictureBox
End Class
End Namespace
