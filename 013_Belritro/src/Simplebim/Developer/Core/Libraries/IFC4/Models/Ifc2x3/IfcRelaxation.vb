' Wraps a relaxation row with two nullable double columns. Unlike the relationship wrappers in
' this set, it derives straight from Ifc2x3Base. Values pass through GetDoubleValue and
' SetDoubleValueIfChanged.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
  Public Class IfcRelaxation
    Inherits Ifc2x3Base

    Public Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
      MyBase.New(row)
    End Sub

    Public Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
      ' Uses the parameterless base constructor rather than the Boolean one, then binds to this
      ' type's table as the other wrappers do.
      MyBase.New()
      Dim table As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table = model.Tables(Ifc2x3TableNames.IfcRelaxation)
      SetTable(table, False)
    End Sub

    Public Property RelaxationValue As Double?
      Get
        ' The Double? return lets the getter yield Nothing as well as a number.
        Return GetDoubleValue(Ifc2x3ColumnNames.IfcRelaxation_RelaxationValue)
      End Get
      Set(ByVal value As Double?)
        ' Nothing is accepted as a value, and how it is stored is left to SetDoubleValueIfChanged.
        ' The same holds for InitialStress below.
        SetDoubleValueIfChanged(Ifc2x3ColumnNames.IfcRelaxation_RelaxationValue, value)
      End Set
    End Property

    Public Property InitialStress As Double?
      Get
        Return GetDoubleValue(Ifc2x3ColumnNames.IfcRelaxation_InitialStress)
      End Get
      Set(ByVal value As Double?)
        SetDoubleValueIfChanged(Ifc2x3ColumnNames.IfcRelaxation_InitialStress, value)
      End Set
    End Property

  End Class
End Namespace
