' Abstract flow controller type with only protected constructors, so instances come from
' subclasses that pass a row or a Boolean to the base.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Public MustInherit Class IfcFlowControllerType
        Inherits IfcDistributionFlowElementType

        Protected Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub
    End Class

End Namespace
