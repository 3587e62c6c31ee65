' Defines a class with no members that code outside it cannot instantiate, because its only
' constructor is private.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.CubeModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Math.Common

Namespace ModelView

Public Class ModelviewHelper
    ''' <summary>
    ''' Declaring this replaces the public default constructor that Visual Basic would otherwise
    ''' generate.
    ''' </summary>
    Private Sub New()
    End Sub

End Class

End Namespace
