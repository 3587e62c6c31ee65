Option Explicit On
Option Strict On

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3


    ''' <summary>
    ''' IfcTextureCoordinate
    ''' </summary>
    Public MustInherit Class IfcTextureCoordinate
        Inherits Ifc2x3Base

        ''' <summary>
        ''' Standard constructor for bound DataModel-Rows.
        ''' </summary>
        Protected Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
            ' The class is MustInherit with protected constructors, so only subclasses bind rows
            ' or tables through it.
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Constructor for the derived classes
        ''' to prevent multiple constructors with one parameter.
        ''' </summary>
        Protected Sub New(ByVal dummy As Boolean)
            ' The flag only gives the Model constructors of subclasses a separate signature, and
            ' its value is ignored here.
            MyBase.New()
        End Sub


    End Class


End Namespace
