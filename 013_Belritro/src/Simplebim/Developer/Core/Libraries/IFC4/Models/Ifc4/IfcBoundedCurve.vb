' Abstract layer between IfcCurve and bounded curve types that only forwards both protected
' constructors; with no model constructor, it binds no table of its own.
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public MustInherit Class IfcBoundedCurve
        Inherits IfcCurve

#Region "Constructors"
        Protected Sub New(ByVal row As DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)
        End Sub
#End Region

#Region "Properties"
#End Region

#Region "Functions"
#End Region

    End Class
End Namespace
