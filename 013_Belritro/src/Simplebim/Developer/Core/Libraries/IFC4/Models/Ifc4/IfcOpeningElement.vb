' Wraps an IfcOpeningElement row, either an existing Row or a new instance on the model's table
' 486184, and exposes PredefinedType as a string attribute.
#Region "Imports"

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

#End Region

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

  Public Class IfcOpeningElement : Inherits IfcFeatureElementSubtraction

    Public Sub New(row As Row)
      MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Protected so that subclasses can chain to it and bind their own table, instead of using this
    ''' class's table.
    ''' </summary>
    Protected Sub New(dummy As Boolean)
      MyBase.New(dummy)
    End Sub

    Public Sub New(model As Model)
      MyBase.New(True)
      Dim table = model.Tables.Item(486184)
      Me.SetTable(table, False)
    End Sub

    Public Property PredefinedType As String
      Get
        Return GetStringValue(81722)
      End Get
      Set
        SetStringValueIfChanged(81722, Value)
      End Set
    End Property

  End Class

End Namespace
