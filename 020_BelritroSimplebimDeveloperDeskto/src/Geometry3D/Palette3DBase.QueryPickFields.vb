Imports System.ComponentModel.Design

Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Commands
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Desktop.Interactive
Imports Belritro.Simplebim.Developer.Desktop.Linking
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Belritro.Simplebim.Developer.Desktop.View3D
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolTip
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Geometry3D

    Partial Public MustInherit Class palette3DBase
        Inherits UserControl
        Implements IWithRibbonTab, IWithModuleConfiguration


        Private m_ToolTipInfoGeometry As UltraToolTipInfo

        ''' <summary>
        '''     Provides query pick selector for 3D geoemtry.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_QueryPickStyleGeometry As PickDataStyle

        ''' <summary>
        '''     Storage for the text of the last displayed query pick.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_QueryPickStyle_P As String

        ''' <summary>
        '''     Set while the highlighted rows are being classified.
        ''' </summary>
        ''' <remarks></remarks>
        Private LockMouseDown As Boolean

        ''' <summary>
        '''     Indicates whether the palette is currently dragging the body.
        ''' </summary>
        ''' <remarks></remarks>
        Private IsDraggingBody As Boolean


#Region "ClassifyHighlightedRows"


#End Region

#Region "PickRows"

#End Region

#Region "HideQueryToolTip"

#End Region

#Region "ShowQueryToolTip"


#End Region

#Region "GetPickSolver"


#End Region

    End Class

End Namespace
