' Wraps a spotlight row, adding an orientation reference and three plain-double beam properties to
' the positional light properties it inherits. Its model constructor goes through the protected
' Boolean constructor of IfcLightSourcePositional. It then attaches the spot table instead of the
' positional one.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.FactoryIfc4
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcLightSourceSpot
        Inherits IfcLightSourcePositional

        Public Sub New(ByVal row As Row)

            MyBase.New(row)

        End Sub

        Public Sub New(ByVal model As Model)

            ' True reaches the protected overload of IfcLightSourcePositional, which forwards it
            ' up the chain. Only the spot table is attached here.
            MyBase.New(True)
            Dim table As Table = model.Tables(IfcLightSourceSpotTable)
            SetTable(table, False)

        End Sub

        Public Property Orientation() As IfcDirection

            Get
                Dim value As Ifc4Base = Factory.GetWrapper(GetReferencedRow(IfcLightSourceSpotOrientationName))
                If (value IsNot Nothing) AndAlso TypeOf value Is IfcDirection Then Return DirectCast(value, IfcDirection) Else Return Nothing
            End Get
            Set(ByVal value As IfcDirection)

                ' The setter reads value.Row directly, so value must not be Nothing.
                SetReferencedRow(IfcLightSourceSpotOrientationName, value.Row)
            End Set
        End Property

        ''' <summary>
        ''' ConcentrationExponent, SpreadAngle and BeamWidthAngle all use the plain double
        ''' accessors, not the measure ones that Radius uses.
        ''' </summary>
        Public Property ConcentrationExponent() As Double?

            Get
                Return GetDoubleValue(IfcLightSourceSpotConcentrationExponentName)
            End Get
            Set(ByVal value As Double?)

                SetDoubleValueIfChanged(IfcLightSourceSpotConcentrationExponentName, value)
            End Set
        End Property

        Public Property SpreadAngle() As Double?

            Get
                Return GetDoubleValue(IfcLightSourceSpotSpreadAngleName)
            End Get
            Set(ByVal value As Double?)

                SetDoubleValueIfChanged(IfcLightSourceSpotSpreadAngleName, value)
            End Set
        End Property

        Public Property BeamWidthAngle() As Double?

            Get
                Return GetDoubleValue(IfcLightSourceSpotBeamWidthAngleName)
            End Get
            Set(ByVal value As Double?)

                SetDoubleValueIfChanged(IfcLightSourceSpotBeamWidthAngleName, value)
            End Set
        End Property

    End Class

End Namespace
