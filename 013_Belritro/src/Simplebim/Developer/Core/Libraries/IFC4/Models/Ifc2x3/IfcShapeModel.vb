Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    ''' <summary>
    ''' Abstract middle layer between IfcRepresentation and IfcShapeRepresentation; both protected
    ''' constructors just forward to the base.
    ''' </summary>
    Public MustInherit Class IfcShapeModel
        Inherits IfcRepresentation

        Protected Sub New(row As DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub

    End Class

End Namespace
