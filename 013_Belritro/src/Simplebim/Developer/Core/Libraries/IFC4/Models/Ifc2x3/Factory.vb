Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Partial Public Class Factory
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Wraps a row in the class of its table's IFC2x3 entity (table identity "IFC2X3:IfcWall"
        ''' gives IfcWall). Nothing for Nothing, and for a row no wrapper class fits.
        ''' </summary>
        Public Shared Function GetWrapper(row As DataCube.DataModel.Row) As Ifc2x3Base
            Return TryCast(Ifc4.Factory.CreateWrapper(row, "IFC2X3:", GetType(Factory)), Ifc2x3Base)
        End Function

    End Class


End Namespace
