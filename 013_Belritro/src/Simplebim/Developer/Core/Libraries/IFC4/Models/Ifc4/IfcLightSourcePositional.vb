' Wraps a positional light source row. It holds a point reference for Position, a radius read as a
' measure, and three attenuation factors read as plain doubles. A protected Boolean constructor
' lets subclasses such as IfcLightSourceSpot build on this class and attach their own table. This
' class's own model constructor attaches the positional table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.FactoryIfc4
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcLightSourcePositional
        Inherits IfcLightSource

        Public Sub New(ByVal row As Row)

            MyBase.New(row)

        End Sub

        ''' <summary>
        ''' Passes the flag to the base unchanged. Derived classes, as IfcLightSourceSpot does, call
        ''' it and then run SetTable with their own table.
        ''' </summary>
        Protected Sub New(ByVal dummy As Boolean)

            MyBase.New(dummy)

        End Sub

        Public Sub New(ByVal model As Model)

            MyBase.New(True)
            Dim table As Table = model.Tables(IfcLightSourcePositionalTable)
            SetTable(table, False)

        End Sub

        Public Property Position() As IfcCartesianPoint

            Get
                Dim value As Ifc4Base = Factory.GetWrapper(GetReferencedRow(IfcLightSourcePositionalPositionName))
                ' A referenced row whose wrapper is not an IfcCartesianPoint reads back as
                ' Nothing.
                If (value IsNot Nothing) AndAlso TypeOf value Is IfcCartesianPoint Then Return DirectCast(value, IfcCartesianPoint) Else Return Nothing
            End Get
            Set(ByVal value As IfcCartesianPoint)

                ' The setter reads value.Row directly, so value must not be Nothing.
                SetReferencedRow(IfcLightSourcePositionalPositionName, value.Row)
            End Set
        End Property

        Public Property Radius() As Double?

            Get
                Return GetMeasureValue(IfcLightSourcePositionalRadiusName)
            End Get
            Set(ByVal value As Double?)

                SetMeasureValueIfChanged(IfcLightSourcePositionalRadiusName, value)
            End Set
        End Property

        ''' <summary>
        ''' ConstantAttenuation, DistanceAttenuation and QuadricAttenuation share one pattern: each
        ''' maps to its own column through GetDoubleValue and SetDoubleValueIfChanged.
        ''' </summary>
        Public Property ConstantAttenuation() As Double?

            Get
                Return GetDoubleValue(IfcLightSourcePositionalConstantAttenuationName)
            End Get
            Set(ByVal value As Double?)

                SetDoubleValueIfChanged(IfcLightSourcePositionalConstantAttenuationName, value)
            End Set
        End Property

        Public Property DistanceAttenuation() As Double?

            Get
                Return GetDoubleValue(IfcLightSourcePositionalDistanceAttenuationName)
            End Get
            Set(ByVal value As Double?)

                SetDoubleValueIfChanged(IfcLightSourcePositionalDistanceAttenuationName, value)
            End Set
        End Property

        Public Property QuadricAttenuation() As Double?

            Get
                Return GetDoubleValue(IfcLightSourcePositionalQuadricAttenuationName)
            End Get
            Set(ByVal value As Double?)

                SetDoubleValueIfChanged(IfcLightSourcePositionalQuadricAttenuationName, value)
            End Set
        End Property

    End Class

End Namespace
