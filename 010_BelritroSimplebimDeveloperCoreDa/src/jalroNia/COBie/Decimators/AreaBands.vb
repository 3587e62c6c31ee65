' Stores a density area and bandwidth. Each setter rewrites the inherited caption, so the property
' set last decides the caption text.
Imports Belritro.Simplebim.Developer.Core.DataCube
Namespace Global.jalroNia.COBie.Decimators
Partial Public Class AreaBands


    Private _DensityArea As Double
    Private _DensityBandwidth As Double


    Public Property DensityArea() As Double
        Get
            Return _DensityArea
        End Get
        Set(ByVal value As Double)
            _DensityArea = value
            MyBase.Caption = "Density Area" & vbCrLf & "m2-" & (_DensityArea).Convert_ToDisplayUnits(UnitsLinear, 2)
        End Set
    End Property

    Public Property DensityBandwidth() As Double
        Get
            Return _DensityBandwidth
        End Get
        Set(ByVal value As Double)
            _DensityBandwidth = value
            ' The band runs from the area minus the bandwidth up to the area, so area 10 and
            ' bandwidth 3 give 7 to 10. It reads the current area, so set DensityArea first.
            MyBase.Caption = "Footprint" & vbCrLf & "m2-" & (_DensityArea - _DensityBandwidth).Convert_ToDisplayUnits(UnitsLinear, 2) & " to " & (_DensityArea).Convert_ToDisplayUnits(UnitsLinear, 2)
        End Set
    End Property
End Class
End Namespace
