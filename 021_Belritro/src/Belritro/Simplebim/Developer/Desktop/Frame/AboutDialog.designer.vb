Imports Infragistics.Win

Namespace Belritro.Simplebim.Developer.Desktop.Frame
Partial Class AboutDialog
    Inherits System.Windows.Forms.Form

    Friend WithEvents udsAssemblies As Infragistics.Win.UltraWinDataSource.UltraDataSource
    Friend WithEvents UltraTabPageControl1 As UltraWinTabControl.UltraTabPageControl
    Friend WithEvents UltraTabPageControl2 As UltraWinTabControl.UltraTabPageControl
    Friend WithEvents tlpLicense As TableLayoutPanel
    Friend WithEvents UltraTabPageControl3 As UltraWinTabControl.UltraTabPageControl
End Class
End Namespace
