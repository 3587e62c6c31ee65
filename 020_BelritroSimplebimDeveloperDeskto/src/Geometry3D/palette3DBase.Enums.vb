' Declares nested types of the abstract user control palette3DBase: two enumerations and a
' parameterless delegate, with no fields, methods or state of its own.
Option Explicit On

Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinDataSource
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinListView
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.DataCube.Modifications
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Desktop.Common
Imports Belritro.Simplebim.Developer.Desktop.Development
Imports Belritro.Simplebim.Developer.Desktop.FormControls
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D.VTK
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D.Palette3D
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Belritro.Simplebim.Developer.Desktop.Search3D
Imports Belritro.Simplebim.Developer.Desktop.Settings
Imports Belritro.Simplebim.Developer.Desktop.MainFramework
Imports Belritro.Simplebim.Developer.Desktop.MainFramework.Core
Imports Belritro.Simplebim.Developer.Desktop.BaseDockingWindow
Imports Belritro.Simplebim.Developer.Desktop.DataCube

Namespace Geometry3D

    Partial Public MustInherit Class palette3DBase
        Inherits UserControl

        ''' <summary>
        ''' Members take consecutive Integer values from zero, so CONTAINER is 0 and
        ''' PROPERTYCONTAINER is 2; reordering them changes any value stored as a number.
        ''' </summary>
        Public Enum BucketType
            CONTAINER
            CLASSIFICATIONCONTAINER
            PROPERTYCONTAINER
        End Enum

        ''' <summary>
        ''' A method bound to this delegate must be a Sub with no parameters.
        ''' </summary>
        Public Delegate Sub ModelLoadedEventHandler()

        ''' <summary>
        ''' Implicit numbering makes VTK 0 and WEBSTEP4DirectX 3; appending new members keeps
        ''' existing values unchanged.
        ''' </summary>
        Public Enum Renderer
            VTK
            CADFASTER
            Other
            WEBSTEP4DirectX
        End Enum

    End Class

End Namespace
