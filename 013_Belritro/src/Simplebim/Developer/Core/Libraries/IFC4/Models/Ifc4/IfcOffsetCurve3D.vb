' Wraps an IfcOffsetCurve3D row, either an existing Row or a new instance on the model's table
' 473134. It adds RefDirection, a referenced direction row, to the BasisCurve reference and the
' nullable Distance measure.
#Region "Imports"

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

#End Region

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

  Public Class IfcOffsetCurve3D : Inherits IfcCurve

    Public Sub New(row As Row)
      MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
      MyBase.New(True)
      Dim table = model.Tables.Item(473134)
      Me.SetTable(table, False)
    End Sub

    Public Property BasisCurve As IfcCurve
      Get
        ' Yields Nothing when no wrapper is produced or the referenced row does not wrap an
        ' IfcCurve.
        Dim wrapper = Factory.GetWrapper(GetReferencedRow(5660))
        If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcCurve Then
          Return CType(wrapper, IfcCurve)
        Else
          Return Nothing
        End If
      End Get
      Set(value As IfcCurve)
        SetReferencedRow(5660, value.Row)
      End Set
    End Property

    Public Property Distance As Double?
      Get
        Return GetMeasureValue(24700)
      End Get
      Set
        SetMeasureValueIfChanged(24700, Value)
      End Set
    End Property

    Public Property RefDirection As IfcDirection
      Get
        ' Same pattern as BasisCurve: a wrapper that is missing or not an IfcDirection gives
        ' Nothing.
        Dim wrapper = Factory.GetWrapper(GetReferencedRow(93676))
        If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcDirection Then
          Return CType(wrapper, IfcDirection)
        Else
          Return Nothing
        End If
      End Get
      Set(value As IfcDirection)
        ' Needs a non-Nothing value, because its Row is what gets stored.
        SetReferencedRow(93676, value.Row)
      End Set
    End Property

  End Class

End Namespace
