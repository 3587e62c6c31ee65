' Wraps a hatching row with three single references: an IfcCurveStyle and two IfcCartesianPoint
' values. Each getter resolves the stored row through Factory, and each setter stores the Row of
' the wrapper it is given.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Public Class IfcFillAreaStyleHatching
        Inherits IfcGeometricRepresentationItem

        Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Sub New(model As Model)
            MyBase.New(True)
            Dim t = model.Tables(Tables.IfcFillAreaStyleHatching)
            Call SetTable(t, False)
        End Sub

        Property HatchLineAppearance As IfcCurveStyle
            Get
                ' Returns Nothing both when Factory yields no wrapper and when it yields one of
                ' another type, so a caller cannot tell those two cases apart from the result.
                Dim oWrapper = Factory.GetWrapper(GetReferencedRow(Fields.HatchLineAppearance))
                If oWrapper IsNot Nothing AndAlso TypeOf oWrapper Is IfcCurveStyle Then
                    Return CType(oWrapper, IfcCurveStyle)
                End If
                Return Nothing
            End Get
            Set(ByVal Value As IfcCurveStyle)
                ' Value must not be Nothing, since its Row is read before the reference is stored.
                SetReferencedRow(Fields.HatchLineAppearance, Value.Row)
            End Set
        End Property

        Property PointOfReferenceHatchLine As IfcCartesianPoint
            Get
                Dim oWrapper = Factory.GetWrapper(GetReferencedRow(Fields.PointOfReferenceHatchLine))
                If oWrapper IsNot Nothing AndAlso TypeOf oWrapper Is IfcCartesianPoint Then
                    Return CType(oWrapper, IfcCartesianPoint)
                End If
                Return Nothing
            End Get
            Set(ByVal Value As IfcCartesianPoint)
                ' Both point properties share the wrapper type IfcCartesianPoint and differ only
                ' in their Fields key, so swapping the keys would silently exchange the two
                ' points.
                SetReferencedRow(Fields.PointOfReferenceHatchLine, Value.Row)
            End Set
        End Property

        Property PatternStart As IfcCartesianPoint
            Get
                Dim oWrapper = Factory.GetWrapper(GetReferencedRow(Fields.PatternStart))
                If oWrapper IsNot Nothing AndAlso TypeOf oWrapper Is IfcCartesianPoint Then
                    Return CType(oWrapper, IfcCartesianPoint)
                End If
                Return Nothing
            End Get
            Set(ByVal Value As IfcCartesianPoint)
                SetReferencedRow(Fields.PatternStart, Value.Row)
            End Set
        End Property

    End Class
End Namespace
