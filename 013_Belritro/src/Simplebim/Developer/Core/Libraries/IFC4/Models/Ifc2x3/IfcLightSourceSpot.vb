Option Explicit On
Option Strict On

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.Migration

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <summary>
    ''' A light source is a directive to emit electromagnetic radiation from particular point in 3D space. Several subtypes exist, which provide more detailed information on the type of light source (ambient, point, spot).
    ''' </summary>
    Public Class IfcLightSourceSpot
        Inherits IfcLightSourcePositional

        ''' <summary>
        ''' Position and the three attenuation properties come from IfcLightSourcePositional.
        ''' </summary>
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' MyBase.New(True) reaches the protected positional constructor, so only the spot table is
        ''' bound, not the positional one.
        ''' </summary>
        Public Sub New(ByVal model As DataCube.DataModel.Model)
            MyBase.New(True)
            Dim table As Table = model.Tables.Item(HyperLink.LightSourceSpotTable)
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' Direction the spot is pointing at.
        ''' </summary>
        Public Property Orientation() As IfcDirection
            Get
                ' Returns Nothing when the wrapper is not an IfcDirection. Passing Nothing to the
                ' setter throws.
                Return TryCast(GetWrapper(Me.GetReferencedRow(HyperLink.LightSourceSpot_Orientation)), IfcDirection)
            End Get
            Set(ByVal Value As IfcDirection)
                SetReferencedRow(HyperLink.LightSourceSpot_Orientation, Value.Row)
            End Set
        End Property


        ''' <summary>
        ''' Exponent describing the angle distribution of the light.
        ''' </summary>
        Public Property ConcentrationExponent() As Double?
            Get
                Return GetDoubleValue(HyperLink.LightSourceSpot_ConcentrationExponent)
            End Get
            Set(ByVal Value As Double?)
                SetDoubleValueIfChanged(HyperLink.LightSourceSpot_ConcentrationExponent, Value)
            End Set
        End Property


        ''' <summary>
        ''' Cone angle of the spot light.
        ''' </summary>
        Public Property SpreadAngle() As Double?
            Get
                ' This class makes no unit conversion or range check on the angles or the
                ' exponent.
                Return GetDoubleValue(HyperLink.LightSourceSpot_SpreadAngle)
            End Get
            Set(ByVal Value As Double?)
                SetDoubleValueIfChanged(HyperLink.LightSourceSpot_SpreadAngle, Value)
            End Set
        End Property

        ''' <summary>
        ''' Angle defining the beam width.The beam width is the angle at which the light will have on surface
        ''' </summary>
        Public Property BeamWidthAngle() As Double?
            Get
                Return GetDoubleValue(HyperLink.LightSourceSpot_BeamWidthAngle)
            End Get
            Set(ByVal Value As Double?)
                SetDoubleValueIfChanged(HyperLink.LightSourceSpot_BeamWidthAngle, Value)
            End Set
        End Property

    End Class

End Namespace
