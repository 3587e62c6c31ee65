Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    ''' <summary>
    ''' Abstract base for simple property wrappers; its protected constructors only forward a row or
    ''' the Boolean flag to IfcProperty.
    ''' </summary>
    Public MustInherit Class IfcSimpleProperty
        Inherits IfcProperty

        Protected Sub New(row As DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub

    End Class

End Namespace
