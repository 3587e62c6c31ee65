Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Runtime
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Libraries
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Infragistics.Win.UltraWinToolTip
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinDataSource
Imports Infragistics.Win.UltraWinStatusBar
Imports System.Timers

Namespace Geometry3D

    Partial Public MustInherit Class palette3DBase
        Inherits UserControl


#Region "Properties, Constants and Variables"

        ''' <summary>
        ''' used for scroll time taking operations
        ''' </summary>
        ''' <remarks></remarks>
        Private dTimeFrame As Double

        ''' <summary>
        ''' Stopwatch for measuring elapsed time. As a reference field it stays Nothing until a
        ''' Stopwatch is created and assigned, so any call such as Start or Elapsed before that
        ''' raises a NullReferenceException.
        ''' </summary>
        Private sw As Stopwatch


#End Region

#Region "AUTHORIZED SCROLL"
#End Region

#Region "AUTHORIZED SCROLL DOWN"
#End Region

#Region "TIME ELAPSED"




#End Region

#Region "Refresh buttons"

        ' The actual method to refresh
#End Region

    End Class

End Namespace
