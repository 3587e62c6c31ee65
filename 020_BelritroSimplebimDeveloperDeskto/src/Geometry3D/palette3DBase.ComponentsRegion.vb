Imports Belritro.Simplebim.Developer.Desktop.Ribbon

Namespace Geometry3D

	Partial Public MustInherit Class palette3DBase
        Inherits System.Windows.Forms.UserControl

#Region "components initialize"

#End Region


    End Class

End Namespace
