Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Runtime
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Infragistics.Win

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase : Inherits System.Windows.Forms.UserControl
    Implements IWithRibbonTab, Core.IWithModuleConfiguration

#Region "Fields"

#Region "Non-Document based"

#End Region

#Region "For ribbon synchronization"

    ''' <summary>
    ''' WithEvents means any Handles clauses in this class follow whichever toggle button is
    ''' assigned to these fields. Assigning a new instance or Nothing unhooks the previous button's
    ''' events.
    ''' </summary>
    Private WithEvents _peelingButton As RibbonToggleButton
    Private WithEvents _clippingPlanesButton As RibbonToggleButton
    Private WithEvents _measurementButton As RibbonToggleButton

    ''' <summary>
    ''' Like the three toggles above, this is declared WithEvents, so Nothing stays unhooked until a
    ''' button is assigned.
    ''' </summary>
    Private WithEvents _showOrHideClippingPlaneFramesButton As RibbonToggleButton

#Region "Dialogs and Dockable Windows"


#End Region

#End Region

#End Region

End Class

End Namespace
