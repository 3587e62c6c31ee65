' Wraps an IfcMotorConnectionType row, either an existing Row or a new instance bound to the
' model's table 495330. PredefinedType is read and written as a string attribute of that row.
#Region "Imports"

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

#End Region

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

  Public Class IfcMotorConnectionType : Inherits IfcEnergyConversionDeviceType

    Public Sub New(row As Row)
      MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
      MyBase.New(True)
      Dim table = model.Tables.Item(495330)
      Me.SetTable(table, False)
    End Sub

    Public Property PredefinedType As String
      Get
        Return GetStringValue(81568)
      End Get
      Set
        SetStringValueIfChanged(81568, Value)
      End Set
    End Property

  End Class

End Namespace
