Option Explicit On
Option Strict On
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D.TypeLib
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D.Interfaces
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.Math.Double.Geometry
Imports Infragistics.Win.FormattedLinkLabel

Namespace Geometry3D
    Partial Public MustInherit Class palette3DBase
        Inherits UserControl
        Implements IWithRibbonTab, IWithModuleConfiguration

        ''' <summary>
        ''' The flag starts as False, the Visual Basic default for a Boolean field, until some
        ''' member of the class sets it.
        ''' </summary>
        Private _isApplyingNotification As Boolean
        ''' <summary>
        ''' This integer field and the next both start at zero, because Visual Basic gives every
        ''' field its type's default value when the control is created.
        ''' </summary>
        Private i7fJEbfyxY As Integer
        Private fCbJDG02s6 As Integer


    End Class
End Namespace
