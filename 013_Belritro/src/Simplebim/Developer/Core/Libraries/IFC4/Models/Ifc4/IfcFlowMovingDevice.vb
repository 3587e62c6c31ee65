' Wraps a flow moving device row, either an existing one or a new one placed in the model table
' under key 490546. The Protected Boolean constructor lets subclasses attach their own table
' instead.
Option Explicit On
Option Infer Off

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

  Public Class IfcFlowMovingDevice
    Inherits IfcDistributionFlowElement

    Public Sub New(ByVal row As Row)
      MyBase.New(row)
    End Sub

    Protected Sub New(ByVal dummy As Boolean)
      MyBase.New(dummy)
    End Sub

    Public Sub New(ByVal model As Model)
      MyBase.New(True)

      Dim tableIfcFlowMovingDevice As Table = model.Tables.Item(490546)

      MyBase.SetTable(tableIfcFlowMovingDevice, False)
    End Sub

  End Class

End Namespace
