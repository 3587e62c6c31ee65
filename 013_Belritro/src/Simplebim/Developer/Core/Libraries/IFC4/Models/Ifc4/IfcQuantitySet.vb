Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
''' <summary>
''' Abstract base for quantity sets. Both constructors are protected, so only a subclass can read or
''' create a row, and that subclass picks its own table.
''' </summary>
Public MustInherit Class IfcQuantitySet
    Inherits Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4.IfcPropertySetDefinition

#Region " Constructors "

    ''' <summary>
    ''' Noncreational constructor, when existing data row is read.
    ''' </summary>
    ''' <param name="row"></param>
    ''' <remarks></remarks>
    Protected Sub New(ByVal row As Row)

        MyBase.New(row)

    End Sub
    ''' <summary> Creational constructor, adds new row </summary>
    ''' <remarks>           The dummy argument is needed to differentiate between the two constructors. </remarks>
    Protected Sub New(ByVal dummy As Boolean)

        MyBase.New(dummy)

    End Sub

#End Region

End Class
End Namespace
