' Wraps a data-cube row as an IfcMemberType entity, either around an existing Row or as a new
' instance bound to the model's table 488576. PredefinedType is read and written as a string
' attribute of that row.
#Region "Imports"

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

#End Region

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

  Public Class IfcMemberType : Inherits IfcBuildingElementType

    Public Sub New(row As Row)
      MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
      MyBase.New(True)
      Dim table = model.Tables.Item(488576)
      Me.SetTable(table, False)
    End Sub

    Public Property PredefinedType As String
      Get
        Return GetStringValue(81418)
      End Get
      Set
        SetStringValueIfChanged(81418, Value)
      End Set
    End Property

  End Class

End Namespace
