Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
''' <summary>The definition of a group of related components that perform a common objective within the building</summary>
''' <remarks>A system may describe groupings of components for various systems within a facility, including those for structure, HVAC,
''' lighting, plumbing, fire protection, sprinkler, control, security, conveying, etc. A system may serve other systems.
''' A system does not provide any spatial structure, such as building storey or space. Instead, a system provides information on
''' how a group of components acts together to serve a specific purpose.
''' Inverse attributes are:
''' NONE</remarks>
Public Class IfcSystem
  Inherits IfcGroup
  Public Sub New(row As Row)
    MyBase.New(row)
  End Sub
  ''' <summary>
  ''' Lets subtypes pass the flag on to IfcGroup and then bind their own table instead of IfcSystem.
  ''' </summary>
  Protected Sub New(dummy As Boolean)
    MyBase.New(dummy)
  End Sub
  Public Sub New(model As Model)
    ' IfcSystem adds no attributes of its own. Everything it has comes from IfcGroup.
    MyBase.New(True)
    SetTable(model.Tables("IfcSystem"), False)
  End Sub
End Class
End Namespace
