Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Belritro.Simplebim.Developer.Engine3D.Engines
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.ComData
Imports Belritro.Simplebim.Developer.Core.Events3D
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.Math.Primitives
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Units
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Belritro.Simplebim.Developer.Core.Runtime

' Members of palette3DBase.7 from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

        Public ReadOnly Property AvailableHeight As Integer
            Get
                Dim _availableHeight As Integer
                Dim _containerSize As System.Drawing.Size

                If Me.ControlTreeView.Visible Then
                    _containerSize = Me.Size
                    ' When the tree view is visible, its height is taken off, for example 600 -
                    ' 200 = 400. The result goes negative if the tree view is taller than the
                    ' control.
                    _availableHeight = _containerSize.Height - Me.ControlTreeView.Height
                Else
                    _containerSize = Me.Size
                    _availableHeight = _containerSize.Height
                End If

                Return _availableHeight
            End Get
        End Property

End Class
End Namespace
