Option Explicit On
Option Strict On

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.Migration

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <summary>
    ''' A light source is a directive to emit electromagnetic radiation from particular point in 3D space. Several subtypes exist, which provide more detailed information on the type of light source (ambient, point, spot).
    ''' </summary>
    Public Class IfcLightSourcePositional
        Inherits IfcLightSource

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Lets IfcLightSourceSpot reach the base flag constructor without this class binding its
        ''' own table.
        ''' </summary>
        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)
            ' do nothing
        End Sub

        ''' <summary>
        ''' Runs the base flag constructor first, then binds to the positional table. A spot created
        ''' from a model binds the spot table instead.
        ''' </summary>
        Public Sub New(ByVal model As DataCube.DataModel.Model)
            MyBase.New(True)
            Dim table As Table = model.Tables.Item(HyperLink.LightSourcePositionalTable)
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' Position of the point light source.
        ''' </summary>
        Public Property Position() As IfcCartesianPoint
            Get
                ' Returns Nothing when the wrapper is not an IfcCartesianPoint.
                Return TryCast(GetWrapper(Me.GetReferencedRow(HyperLink.LightSourcePositional_Position)), IfcCartesianPoint)
            End Get
            Set(ByVal Value As IfcCartesianPoint)
                ' Value must be non-Nothing, so the position cannot be cleared through this
                ' setter.
                SetReferencedRow(HyperLink.LightSourcePositional_Position, Value.Row)
            End Set
        End Property


        ''' <summary>
        ''' Constant path loss is the attenuation by the distance from the signal source.
        ''' </summary>
        Public Property ConstantAttenuation() As Double?
            Get
                ' The three attenuation coefficients are stored independently; this class combines
                ' none of them and checks no range.
                Return GetDoubleValue(HyperLink.LightSourcePositional_ConstantAttenuation)
            End Get
            Set(ByVal Value As Double?)
                SetDoubleValueIfChanged(HyperLink.LightSourcePositional_ConstantAttenuation, Value)
            End Set
        End Property


        ''' <summary>
        ''' A value called distance attenuation is being used by the OpenGl to make an distance effect to the light.
        ''' </summary>
        Public Property DistanceAttenuation() As Double?
            Get
                Return GetDoubleValue(HyperLink.LightSourcePositional_DistanceAttenuation)
            End Get
            Set(ByVal Value As Double?)
                SetDoubleValueIfChanged(HyperLink.LightSourcePositional_DistanceAttenuation, Value)
            End Set
        End Property


        ''' <summary>
        ''' Quadratic attenuation coefficient.
        ''' </summary>
        Public Property QuadricAttenuation() As Double?
            Get
                Return GetDoubleValue(HyperLink.LightSourcePositional_QuadricAttenuation)
            End Get
            Set(ByVal Value As Double?)
                SetDoubleValueIfChanged(HyperLink.LightSourcePositional_QuadricAttenuation, Value)
            End Set
        End Property

    End Class

End Namespace
