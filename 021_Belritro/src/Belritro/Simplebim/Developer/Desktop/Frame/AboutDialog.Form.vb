Imports Belritro.Lorrevan.Developer.Core.Application
Imports Belritro.Lorrevan.Developer.Desktop.Common
Imports Infragistics.Win
Imports Infragistics.Win.AppStyling
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinDataSource
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Win.UltraWinToolbars
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.Layout

Namespace Belritro.Simplebim.Developer.Desktop.Frame

    Partial Public Class AboutDialog
        Inherits System.Windows.Forms.Form

    End Class

End Namespace
