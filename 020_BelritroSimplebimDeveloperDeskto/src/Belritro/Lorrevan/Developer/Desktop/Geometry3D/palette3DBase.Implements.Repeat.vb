Imports Belritro.Simplebim.Developer.Desktop
Imports Belritro.Lorrevan.Developer.Core
Imports Belritro.Lorrevan.Developer.Core.DataCube
Imports Belritro.Lorrevan.Developer.Core.DataCube.Commands
Imports Belritro.Lorrevan.Developer.Core.DataCube.CoreQuery
Imports Belritro.Lorrevan.Developer.Core.DataCube.CoreQuery.Rank
Imports Belritro.Lorrevan.Developer.Core.DataCube.DataModel
Imports Belritro.Lorrevan.Developer.Core.DataCube.DataModelView
Imports Belritro.Lorrevan.Developer.Core.DataCube.DataModelView.Analytics
Imports Belritro.Lorrevan.Developer.Core.DataCube.Identification
Imports Belritro.Lorrevan.Developer.Core.DataCube.Query
Imports Belritro.Lorrevan.Developer.Core.DataCube.Rendering
Imports Belritro.Lorrevan.Developer.Core.DataCube.Selection
Imports Belritro.Lorrevan.Developer.Core.DataCube.Style
Imports Belritro.Lorrevan.Developer.Core.DataCube.Variables
Imports Belritro.Lorrevan.Developer.Core.Libraries
Imports Belritro.Lorrevan.Developer.Core.Libraries.DC
Imports Belritro.Lorrevan.Developer.Core.Math.Double
Imports Belritro.Lorrevan.Developer.Core.Networking
Imports Belritro.Lorrevan.Developer.Core.Plugin
Imports Belritro.Lorrevan.Developer.Desktop.Geometry3D
Imports Belritro.Lorrevan.Developer.Desktop.Geometry3D.SignInActions
Imports Belritro.Lorrevan.Developer.Desktop.Players
Imports Belritro.Lorrevan.Developer.Desktop.Players.UITools
Imports Belritro.Lorrevan.Developer.Desktop.Ribbon
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinDataSource
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinListView
Imports Infragistics.Win.UltraWinStatusBar
Imports Infragistics.Win.UltraWinToolTip
Imports Infragistics.Win.UltraWinTree
#Disable Warning BC42016
#Disable Warning BC42016
#Disable Warning BC42016
Namespace Global.Belritro.Lorrevan.Developer.Desktop.Geometry3D

    Partial Public MustInherit Class palette3DBase
        Inherits UserControl
        Implements IWithRibbonTab
        Implements IWithModuleConfiguration

    End Class
End Namespace
#Enable Warning BC42016
#Enable Warning BC42016
#Enable Warning BC42016
