Imports System.Drawing
Imports Belritro.Simplebim.Developer.Core.Math.Euclidean3D
Imports Belritro.Simplebim.Developer.Core.Decimator
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Foundations
Imports System.Drawing.Drawing2D
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.Math.Euclidean2D
Imports Belritro.Simplebim.Developer.Core.DataCube.DataGeometry

Namespace DataModelView

    Partial Public MustInherit Class ModelView
        Implements IDisposable, IWithAppearance3D, IWithAppearance2D, IComparable(Of ModelView)

#Region "Events"



#End Region

    End Class
End Namespace
