' Wraps an IfcMetric constraint row, either an existing Row or a new instance bound to the model's
' table 468082. Benchmark and ValueSource map to string attributes, and ReferencePath maps to a
' row that the record references.
#Region "Imports"

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

#End Region

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

  Public Class IfcMetric : Inherits IfcConstraint

    Public Sub New(row As Row)
      MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
      MyBase.New(True)
      Dim table = model.Tables.Item(468082)
      Me.SetTable(table, False)
    End Sub

    Public Property Benchmark As String
      Get
        Return GetStringValue(6424)
      End Get
      Set
        SetStringValueIfChanged(6424, Value)
      End Set
    End Property

    Public Property ValueSource As String
      Get
        Return GetStringValue(130234)
      End Get
      Set
        SetStringValueIfChanged(130234, Value)
      End Set
    End Property

    Public Property ReferencePath As IfcReference
      Get
        ' Factory turns the referenced row into a wrapper. If it produces none, or the wrapper is
        ' not an IfcReference, the property yields Nothing rather than failing on the cast.
        Dim wrapper = Factory.GetWrapper(GetReferencedRow(94640))
        If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcReference Then
          Return CType(wrapper, IfcReference)
        Else
          Return Nothing
        End If
      End Get
      Set(value As IfcReference)
        ' Needs a non-Nothing value, since its Row is what gets stored as the reference.
        SetReferencedRow(94640, value.Row)
      End Set
    End Property

  End Class

End Namespace
