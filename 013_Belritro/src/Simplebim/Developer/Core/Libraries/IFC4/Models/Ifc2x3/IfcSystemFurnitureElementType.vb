Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
''' <summary>The definition of commonly shared information for system furniture element occurrences</summary>
''' <remarks>It is possible to specify that a element occurrence belongs to a System by the use of the IfcRelAssignsToGroup
''' relationship, applied to a Group (Category) of type System (provided by the PredefinedAType attribute).
''' Inverse attributes are:
''' NONE</remarks>
Public Class IfcSystemFurnitureElementType
  Inherits IfcFurnishingElementType
  Public Sub New(row As Row)
    MyBase.New(row)
  End Sub
  Public Sub New(model As Model)
    ' Binds the IfcSystemFurnitureElementType table. All attributes come from
    ' IfcFurnishingElementType, since this type adds none.
    MyBase.New(True)
    SetTable(model.Tables("IfcSystemFurnitureElementType"), False)
  End Sub
End Class
End Namespace
