' Wrapper for a cooled beam type row with a PredefinedType kept as a plain string. The model
' constructor runs the base's flag path first and then selects the IfcCooledBeamType table by its
' literal name.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcCooledBeamType
  Inherits IfcEnergyConversionDeviceType

#Region "Constructors"
  Public Sub New(row As Row)
    MyBase.New(row)
  End Sub

  Public Sub New(model As Model)
    MyBase.New(True)
    Dim table = model.Tables("IfcCooledBeamType")
    SetTable(table, False)
  End Sub
#End Region

#Region "Properties"
  Public Property PredefinedType As String
    Get
      Return GetStringValue("PredefinedType")
    End Get
    Set(value As String)
      SetStringValueIfChanged("PredefinedType", value)
    End Set
  End Property

#End Region

End Class

End Namespace
