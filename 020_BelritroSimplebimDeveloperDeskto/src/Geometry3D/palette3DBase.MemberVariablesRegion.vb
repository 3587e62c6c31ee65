#Region "Imports"

Imports Belritro.Simplebim.Developer.Desktop.Geometry3D.UIFacade

#End Region

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase
    Inherits UserControl

#Region "Member Variables"

#End Region

End Class

End Namespace
