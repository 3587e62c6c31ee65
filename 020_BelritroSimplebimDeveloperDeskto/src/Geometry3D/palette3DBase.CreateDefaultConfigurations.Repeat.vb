' Declares, for one part of the abstract palette user control, the hook that concrete palettes use
' to build their default palette configurations; the control also exposes a ribbon tab and module
' configuration through the two interfaces it implements.
Imports System.Xml.Serialization
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTree
Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase
  Inherits UserControl
  Implements Belritro.Simplebim.Developer.Desktop.Ribbon.IWithRibbonTab, Belritro.Simplebim.Developer.Core.IWithModuleConfiguration

#Region "Properties"

#End Region

#Region "Declarations"


#End Region

#Region "Constructors & destructors"

  ''' <summary>
  ''' Has no body, so every non-abstract subclass must override it, and the subclass alone decides
  ''' what the defaults contain.
  ''' </summary>
  Protected MustOverride Sub CreateDefaultPaletteConfigurations()

#End Region


#Region "Properties"


#End Region


#Region "Methods"


#End Region


#Region "Getters and Setters"


#End Region


#Region "Events"


#Region "DragAndDrop"


#End Region


#Region "Buttons"


#End Region

#End Region

#Region "Drag and drop sprcific functionality"
  '' timers for drag and drop


#End Region

#Region "Dragndrop"

#End Region

End Class

End Namespace
