' Wraps an IfcOccupant actor row, either an existing Row or a new instance bound to the model's
' table 491452. PredefinedType is read and written as a string attribute of that row.
#Region "Imports"

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

#End Region

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

  Public Class IfcOccupant : Inherits IfcActor

    Public Sub New(row As Row)
      MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
      MyBase.New(True)
      Dim table = model.Tables.Item(491452)
      Me.SetTable(table, False)
    End Sub

    Public Property PredefinedType As String
      Get
        Return GetStringValue(81656)
      End Get
      Set
        SetStringValueIfChanged(81656, Value)
      End Set
    End Property

  End Class

End Namespace
