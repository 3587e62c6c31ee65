' Adds a nullable ConversionOffset to a conversion-based unit and binds new instances to the
' IfcConversionBasedUnitWithOffset table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcConversionBasedUnitWithOffset
  Inherits IfcConversionBasedUnit

#Region "Constructors"
  Public Sub New(row As Row)
    MyBase.New(row)
  End Sub

  Public Sub New(model As Model)
    ' Reaches the protected flag constructor of IfcConversionBasedUnit, then binds this class's
    ' own table instead.
    MyBase.New(True)
    Dim table = model.Tables("IfcConversionBasedUnitWithOffset")
    SetTable(table, False)
  End Sub
#End Region

#Region "Properties"
  ''' <summary>
  ''' Nullable, so readers must handle Nothing as well as numbers.
  ''' </summary>
  Public Property ConversionOffset As Double?
    Get
      Return GetDoubleValue("ConversionOffset")
    End Get
    Set(value As Double?)
      SetDoubleValueIfChanged("ConversionOffset", value)
    End Set
  End Property

#End Region

End Class

End Namespace
