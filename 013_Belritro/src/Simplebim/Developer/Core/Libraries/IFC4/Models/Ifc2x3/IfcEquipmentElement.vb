' Concrete element wrapper with no attributes of its own; it wraps an existing Row or, given a
' Model, binds the "IfcEquipmentElement" table after the dummy base constructor.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

''' <summary>
''' L2
''' </summary>
Public Class IfcEquipmentElement
Inherits IfcElement
Public Sub New(ByVal row As Row)
MyBase.New(row)
End Sub

Public Sub New(ByVal model As Model)
MyBase.New(True)
SetTable(model.Tables("IfcEquipmentElement"), False)
End Sub

End Class
End Namespace
