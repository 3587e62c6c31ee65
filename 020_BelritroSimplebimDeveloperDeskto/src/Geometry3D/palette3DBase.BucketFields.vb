' Declares two private fields for the palette3DBase user control; because the class is partial,
' every member of the class can share them.
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Libraries.DC.VirtualObjects
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Belritro.Simplebim.Developer.Desktop.Utils.dxfTextfile
Imports Belritro.Simplebim.Developer.Desktop.Forms
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D.O3DAREF
Namespace Geometry3D
    Partial Public MustInherit Class palette3DBase
        Inherits UserControl

#Region "Field region"
        ''' <summary>
        ''' Defaults to Nothing until assigned, so dereferencing it before then throws a
        ''' NullReferenceException.
        ''' </summary>
        Private _3dBuckets As BucketManager
        ''' <summary>
        ''' Holds False until code sets it.
        ''' </summary>
        Private _flag_wasEarHidingEnabled As Boolean
#End Region

#Region "selection handling"









#End Region

    End Class

End Namespace
