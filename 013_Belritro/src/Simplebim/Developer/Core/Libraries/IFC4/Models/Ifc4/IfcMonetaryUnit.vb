' Wraps an IfcMonetaryUnit row and exposes its Currency as a string attribute stored in that row.
#Region "Imports"

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

#End Region

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

  Public Class IfcMonetaryUnit : Inherits Ifc4Base

    Public Sub New(row As Row)
      MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Creates a new instance bound to table 475366 of the given model instead of wrapping an
    ''' existing row.
    ''' </summary>
    Public Sub New(model As Model)
      Dim table = model.Tables.Item(475366)
      Me.SetTable(table, False)
    End Sub

    Public Property Currency As String
      Get
        Return GetStringValue(16370)
      End Get
      Set
        SetStringValueIfChanged(16370, Value)
      End Set
    End Property

  End Class

End Namespace
