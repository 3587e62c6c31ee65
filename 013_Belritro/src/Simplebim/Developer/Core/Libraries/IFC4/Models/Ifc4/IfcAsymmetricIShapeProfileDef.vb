' Wraps an I-shape profile row whose two flanges are sized independently. Top and bottom each have
' their own width, thickness, fillet radius, edge radius and slope, and both share one overall
' depth and one web thickness. Every property is a nullable double, stored through the measure
' helpers under the lowercase form of its own name. No property checks ranges or consistency
' between values, such as the two flange thicknesses fitting within the overall depth.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcAsymmetricIShapeProfileDef
  Inherits IfcParameterizedProfileDef

  Public Sub New(row As Row)
    MyBase.New(row)
  End Sub

  ''' <summary>
  ''' Chains to the base's Boolean constructor, then binds the new wrapper to the asymmetric I-shape
  ''' table.
  ''' </summary>
  Public Sub New(model As Model)
    MyBase.New(True)
    Dim table As Table = model.Tables("ifcasymmetricishapeprofiledef")
    SetTable(table, False)
  End Sub

  ''' <summary>
  ''' The type is nullable so an unset dimension can be represented as Nothing. The setter passes
  ''' the value, Nothing included, straight to the helper.
  ''' </summary>
  Public Property BottomFlangeWidth() As Nullable(Of Double)
    Get
      Return GetMeasureValue("bottomflangewidth")
    End Get
    Set(ByVal value As Nullable(Of Double))
      SetMeasureValueIfChanged("bottomflangewidth", value)
    End Set
  End Property

  Public Property OverallDepth() As Nullable(Of Double)
    Get
      Return GetMeasureValue("overalldepth")
    End Get
    Set(ByVal value As Nullable(Of Double))
      SetMeasureValueIfChanged("overalldepth", value)
    End Set
  End Property

  ''' <summary>
  ''' A single web thickness serves both flanges; there is no separate top or bottom web value.
  ''' </summary>
  Public Property WebThickness() As Nullable(Of Double)
    Get
      Return GetMeasureValue("webthickness")
    End Get
    Set(ByVal value As Nullable(Of Double))
      SetMeasureValueIfChanged("webthickness", value)
    End Set
  End Property

  Public Property BottomFlangeThickness() As Nullable(Of Double)
    Get
      Return GetMeasureValue("bottomflangethickness")
    End Get
    Set(ByVal value As Nullable(Of Double))
      SetMeasureValueIfChanged("bottomflangethickness", value)
    End Set
  End Property

  Public Property BottomFlangeFilletRadius() As Nullable(Of Double)
    Get
      Return GetMeasureValue("bottomflangefilletradius")
    End Get
    Set(ByVal value As Nullable(Of Double))
      SetMeasureValueIfChanged("bottomflangefilletradius", value)
    End Set
  End Property

  ''' <summary>
  ''' The top-flange members mirror the bottom-flange ones. When adding a flange dimension, add it
  ''' for both so the two sets stay parallel.
  ''' </summary>
  Public Property TopFlangeWidth() As Nullable(Of Double)
    Get
      Return GetMeasureValue("topflangewidth")
    End Get
    Set(ByVal value As Nullable(Of Double))
      SetMeasureValueIfChanged("topflangewidth", value)
    End Set
  End Property

  Public Property TopFlangeThickness() As Nullable(Of Double)
    Get
      Return GetMeasureValue("topflangethickness")
    End Get
    Set(ByVal value As Nullable(Of Double))
      SetMeasureValueIfChanged("topflangethickness", value)
    End Set
  End Property

  Public Property TopFlangeFilletRadius() As Nullable(Of Double)
    Get
      Return GetMeasureValue("topflangefilletradius")
    End Get
    Set(ByVal value As Nullable(Of Double))
      SetMeasureValueIfChanged("topflangefilletradius", value)
    End Set
  End Property

  Public Property BottomFlangeEdgeRadius() As Nullable(Of Double)
    Get
      Return GetMeasureValue("bottomflangeedgeradius")
    End Get
    Set(ByVal value As Nullable(Of Double))
      SetMeasureValueIfChanged("bottomflangeedgeradius", value)
    End Set
  End Property

  ''' <summary>
  ''' Slopes are stored as raw doubles, with no unit conversion in this wrapper.
  ''' </summary>
  Public Property BottomFlangeSlope() As Nullable(Of Double)
    Get
      Return GetMeasureValue("bottomflangeslope")
    End Get
    Set(ByVal value As Nullable(Of Double))
      SetMeasureValueIfChanged("bottomflangeslope", value)
    End Set
  End Property

  Public Property TopFlangeEdgeRadius() As Nullable(Of Double)
    Get
      Return GetMeasureValue("topflangeedgeradius")
    End Get
    Set(ByVal value As Nullable(Of Double))
      SetMeasureValueIfChanged("topflangeedgeradius", value)
    End Set
  End Property

  Public Property TopFlangeSlope() As Nullable(Of Double)
    Get
      Return GetMeasureValue("topflangeslope")
    End Get
    Set(ByVal value As Nullable(Of Double))
      SetMeasureValueIfChanged("topflangeslope", value)
    End Set
  End Property

End Class

End Namespace
