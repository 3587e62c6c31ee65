' Abstract base for flow fitting types; only subclasses can construct it, either wrapping an
' existing row or chaining to the Boolean constructor before attaching their own table.
Option Explicit On
Option Strict On
Option Infer Off

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

  Public MustInherit Class IfcFlowFittingType
    Inherits IfcDistributionFlowElementType

    Protected Sub New(ByVal row As Row)
      MyBase.New(row)
    End Sub

    Protected Sub New(ByVal dummy As Boolean)
      MyBase.New(dummy)
    End Sub

  End Class

End Namespace
