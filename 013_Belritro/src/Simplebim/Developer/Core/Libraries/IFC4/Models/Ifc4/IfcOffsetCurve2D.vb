' Wraps an IfcOffsetCurve2D row, either an existing Row or a new instance on the model's table
' 473088. BasisCurve is a referenced curve row, and Distance is a nullable measure.
#Region "Imports"

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

#End Region

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

  Public Class IfcOffsetCurve2D : Inherits IfcCurve

    Public Sub New(row As Row)
      MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
      MyBase.New(True)
      Dim table = model.Tables.Item(473088)
      Me.SetTable(table, False)
    End Sub

    Public Property BasisCurve As IfcCurve
      Get
        ' Yields Nothing when no wrapper is produced or the referenced row does not wrap an
        ' IfcCurve.
        Dim wrapper = Factory.GetWrapper(GetReferencedRow(5592))
        If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcCurve Then
          Return CType(wrapper, IfcCurve)
        Else
          Return Nothing
        End If
      End Get
      Set(value As IfcCurve)
        SetReferencedRow(5592, value.Row)
      End Set
    End Property

    ''' <summary>
    ''' Nullable, so Nothing is a possible value alongside any measured distance.
    ''' </summary>
    Public Property Distance As Double?
      Get
        Return GetMeasureValue(24636)
      End Get
      Set
        SetMeasureValueIfChanged(24636, Value)
      End Set
    End Property

  End Class

End Namespace
