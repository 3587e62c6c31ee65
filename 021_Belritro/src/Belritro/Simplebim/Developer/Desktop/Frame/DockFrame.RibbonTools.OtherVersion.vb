' Returns a ribbon image as a Bitmap for callers that need that type.
Imports System.IO
Imports Infragistics.Win
Imports Infragistics.Win.AppStyling
Imports Infragistics.Win.AppStyling.Runtime
Imports Infragistics.Win.UltraWinTabControl
Imports Belritro.Simplebim.Developer
Imports Belritro.Simplebim.Developer.BuiltIn.Palettes
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Components
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.Simplebim.Developer.Desktop.Common.Components
Imports Belritro.Simplebim.Developer.Desktop.Common.Modules
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Belritro.Simplebim.Developer.Desktop.Ribbon

' Members of DockFrame.RibbonTools that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace Belritro.Simplebim.Developer.Desktop.Frame
Partial Public Class DockFrame

#Region "Ribbon images"

        Public Function GetRibbonBitmap(key As String, size As RibbonButtonSize, [default] As Image) As Bitmap
            Dim ribbonImage As Image = Me.RibbonImages.GetImage(key, size, [default])
            ' GetImage can return any Image; anything other than a Bitmap yields Nothing instead
            ' of a conversion, so callers must check for Nothing.
            If TypeOf ribbonImage Is Bitmap Then
                Return DirectCast(ribbonImage, Bitmap)
            Else
                Return Nothing
            End If
        End Function

#End Region

End Class
End Namespace
