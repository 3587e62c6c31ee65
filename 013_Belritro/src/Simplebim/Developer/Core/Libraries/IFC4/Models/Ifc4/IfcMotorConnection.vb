' Wraps an IfcMotorConnection device row, either an existing Row or a new instance bound to the
' model's table 495280. PredefinedType is read and written as a string attribute of that row.
#Region "Imports"

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

#End Region

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

  Public Class IfcMotorConnection : Inherits IfcEnergyConversionDevice

    Public Sub New(row As Row)
      MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
      MyBase.New(True)
      Dim table = model.Tables.Item(495280)
      Me.SetTable(table, False)
    End Sub

    Public Property PredefinedType As String
      Get
        Return GetStringValue(81488)
      End Get
      Set
        SetStringValueIfChanged(81488, Value)
      End Set
    End Property

  End Class

End Namespace
