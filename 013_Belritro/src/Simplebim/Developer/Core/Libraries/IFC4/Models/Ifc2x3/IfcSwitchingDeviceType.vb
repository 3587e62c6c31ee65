Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
''' <summary>Definition of a type of switching device.</summary>
''' <remarks>IfcSwitchingDeviceType is a subtype of IfcFlowControllerType, and is used to devices and can be used to
''' control the flow of media or energy, or may be used for protection or isolation.
''' This entity is part of the IfcElectricalDomain.
''' Inverse attributes are:
''' NONE</remarks>
Public Class IfcSwitchingDeviceType
  Inherits IfcFlowControllerType
  Public Sub New(row As Row)
    MyBase.New(row)
  End Sub
  Public Sub New(model As Model)
    ' The Boolean base constructor is used so that this class binds the IfcSwitchingDeviceType
    ' table itself.
    MyBase.New(True)
    SetTable(model.Tables("IfcSwitchingDeviceType"), False)
  End Sub
  ''' <summary>
  ''' Stored as plain text. No check against a list of allowed values is made here.
  ''' </summary>
  Public Property PredefinedType As String
    Get
      Return GetStringValue(992786)
    End Get
    Set
      SetStringValueIfChanged(992786, Value)
    End Set
  End Property

End Class
End Namespace
