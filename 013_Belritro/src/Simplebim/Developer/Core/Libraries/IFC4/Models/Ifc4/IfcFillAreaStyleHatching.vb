' Wraps a hatching row with three single references and a hatch line angle. The references are one
' curve style and two Cartesian points. Each reference getter fetches the referenced row, asks the
' factory for its wrapper and returns it only when it has the expected type; otherwise it returns
' Nothing. Setters store the wrapper's underlying row, so the assigned object must already have
' one. Construction follows the usual pattern of adopting a row or binding to the model's table.
Option Explicit On
Option Strict On

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Logging
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC
Imports Belritro.Simplebim.Developer.Core.Libraries

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcFillAreaStyleHatching
        Inherits IfcGeometricRepresentationItem

#Region " Constructors "
        Public Sub New(row As Row)
            MyBase.New(row)

        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim sourceTable As Table = model.Tables(DcConstants.IfcFillAreaStyleHatching)
            SetTable(sourceTable, False)
        End Sub
#End Region

#Region " Attributes " ' Begin of Objects Attributes


        Property HatchLineAppearance() As IfcCurveStyle
            Get
                Dim value As IfcCurveStyle
                ' If the referenced row wraps as some other type, the getter returns Nothing
                ' instead of failing. A result of Nothing may therefore come from a reference
                ' whose wrapper is not an IfcCurveStyle.
                Dim v As Ifc4Base = factory.GetWrapper(GetReferencedRow(DcConstants.IfcFillAreaStyleHatching_HatchLineAppearance))
                If v IsNot Nothing AndAlso TypeOf v Is IfcCurveStyle Then
                    value = CType(v, IfcCurveStyle)
                Else
                    value = Nothing
                End If
                Return value
            End Get
            Set(value As IfcCurveStyle)
                ' Only the row is stored, not the wrapper. The value must be non-Nothing, because
                ' its Row is read before anything is written.
                SetReferencedRow(DcConstants.IfcFillAreaStyleHatching_HatchLineAppearance, value.Row)
            End Set
        End Property

        Property PointOfReferenceHatchLine() As IfcCartesianPoint
            Get
                Dim value As IfcCartesianPoint
                Dim v As Ifc4Base = factory.GetWrapper(GetReferencedRow(DcConstants.IfcFillAreaStyleHatching_PointOfReferenceHatchLine))
                ' Same type filter as above: a row that wraps as anything other than
                ' IfcCartesianPoint gives Nothing.
                If v IsNot Nothing AndAlso TypeOf v Is IfcCartesianPoint Then
                    value = CType(v, IfcCartesianPoint)
                Else
                    value = Nothing
                End If
                Return value
            End Get
            Set(value As IfcCartesianPoint)
                ' Needs a non-Nothing point, since its Row is what gets stored as the reference.
                SetReferencedRow(DcConstants.IfcFillAreaStyleHatching_PointOfReferenceHatchLine, value.Row)
            End Set
        End Property

        Property PatternStart() As IfcCartesianPoint
            Get
                Dim value As IfcCartesianPoint
                Dim v As Ifc4Base = factory.GetWrapper(GetReferencedRow(DcConstants.IfcFillAreaStyleHatching_PatternStart))
                ' Uses its own column key but the same lookup and type check as
                ' PointOfReferenceHatchLine.
                If v IsNot Nothing AndAlso TypeOf v Is IfcCartesianPoint Then
                    value = CType(v, IfcCartesianPoint)
                Else
                    value = Nothing
                End If
                Return value
            End Get
            Set(value As IfcCartesianPoint)
                SetReferencedRow(DcConstants.IfcFillAreaStyleHatching_PatternStart, value.Row)
            End Set
        End Property

        Property HatchLineAngle() As Nullable(Of Double)
            Get
                ' The angle goes through the measure accessors, not the plain double ones used for
                ' numeric columns such as TilingScale.
                Return GetMeasureValue(DcConstants.IfcFillAreaStyleHatching_HatchLineAngle)
            End Get
            Set(ByVal value As Nullable(Of Double))
                SetMeasureValueIfChanged(DcConstants.IfcFillAreaStyleHatching_HatchLineAngle, value)
            End Set
        End Property

#End Region '' End of Objects Attributes

    End Class

End Namespace
