' Abstract type layer over IfcDistributionFlowElementType that adds no attributes and forwards the
' row and dummy constructors.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

''' <summary>
''' L2
''' </summary>
Public MustInherit Class IfcEnergyConversionDeviceType
Inherits IfcDistributionFlowElementType
Protected Sub New(ByVal row As Row)
MyBase.New(row)
End Sub

Protected Sub New(dummy As Boolean)
     MyBase.New(dummy)
End Sub

End Class
End Namespace
