' Wraps one row of an L-shape profile table as a typed object with six nullable numeric
' properties. An instance either wraps an existing row or is attached to a model's table. Every
' property then reads through GetMeasureValue and writes through SetMeasureValueIfChanged, keyed
' by a column-name constant from FactoryIfc4. The values therefore live in the row, and the object
' holds no copy of them.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.FactoryIfc4
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcLShapeProfileDef
        Inherits IfcParameterizedProfileDef

        ''' <summary>
        ''' Wraps a row that already exists, and all property access then goes to that row.
        ''' </summary>
        Public Sub New(ByVal row As Row)

            MyBase.New(row)

        End Sub

        ''' <summary>
        ''' MyBase.New(True) picks the base's Boolean overload instead of the Row one. Because VB
        ''' requires the base call to come first, the model's table is looked up and attached with
        ''' SetTable only after that.
        ''' </summary>
        Public Sub New(ByVal model As Model)

            MyBase.New(True)
            Dim table As Table = model.Tables(IfcLShapeProfileDefTable)
            SetTable(table, False)

        End Sub

        ''' <summary>
        ''' The Double? type lets Nothing be read or written. Width, Thickness, FilletRadius,
        ''' EdgeRadius and LegSlope follow the same measure get/set pattern, each with its own
        ''' column constant.
        ''' </summary>
        Public Property Depth() As Double?

            Get
                Return GetMeasureValue(IfcLShapeProfileDefDepthName)
            End Get
            Set(ByVal value As Double?)

                SetMeasureValueIfChanged(IfcLShapeProfileDefDepthName, value)
            End Set
        End Property

        Public Property Width() As Double?

            Get
                Return GetMeasureValue(IfcLShapeProfileDefWidthName)
            End Get
            Set(ByVal value As Double?)

                SetMeasureValueIfChanged(IfcLShapeProfileDefWidthName, value)
            End Set
        End Property

        Public Property Thickness() As Double?

            Get
                Return GetMeasureValue(IfcLShapeProfileDefThicknessName)
            End Get
            Set(ByVal value As Double?)

                SetMeasureValueIfChanged(IfcLShapeProfileDefThicknessName, value)
            End Set
        End Property

        Public Property FilletRadius() As Double?

            Get
                Return GetMeasureValue(IfcLShapeProfileDefFilletRadiusName)
            End Get
            Set(ByVal value As Double?)

                SetMeasureValueIfChanged(IfcLShapeProfileDefFilletRadiusName, value)
            End Set
        End Property

        Public Property EdgeRadius() As Double?

            Get
                Return GetMeasureValue(IfcLShapeProfileDefEdgeRadiusName)
            End Get
            Set(ByVal value As Double?)

                SetMeasureValueIfChanged(IfcLShapeProfileDefEdgeRadiusName, value)
            End Set
        End Property

        Public Property LegSlope() As Double?

            Get
                Return GetMeasureValue(IfcLShapeProfileDefLegSlopeName)
            End Get
            Set(ByVal value As Double?)

                SetMeasureValueIfChanged(IfcLShapeProfileDefLegSlopeName, value)
            End Set
        End Property

    End Class

End Namespace
