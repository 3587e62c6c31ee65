' Wraps a row of the IFC2x3 annotation fill area table, with one outer boundary curve and a list
' of inner boundary curves. Both properties use the factory to turn referenced rows into wrappers
' on read. On write they store only the wrappers' rows.
Option Explicit On
Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcAnnotationFillArea
    Inherits IfcGeometricRepresentationItem

    Public Sub New(row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As DataCube.DataModel.Model)
        MyBase.New(True) 'Dummy to prevent recursion
        Dim table = model.Tables(Ifc2x3PrivateConstants.CTableAnnotationFillArea)
        SetTable(table, False)
    End Sub

#Region "Datacube wrapped properties"

    Public Property OuterBoundary As IfcCurve
        Get
            ' TryCast yields Nothing when the referenced row's wrapper is not an IfcCurve, instead
            ' of throwing.
            Return TryCast(Factory.GetWrapper(GetReferencedRow(Ifc2x3PrivateConstants.CColumnOuterBoundary)), IfcCurve)
        End Get
        Set(value As IfcCurve)
            SetReferencedRow(Ifc2x3PrivateConstants.CColumnOuterBoundary, value.Row)
        End Set
    End Property

    Public Property InnerBoundaries As List(Of IfcCurve)
        Get
            ' Each read builds a new list, so adding to or removing from it changes nothing
            ' stored; assign the property to write.
            Dim result As New List(Of IfcCurve)
            Dim rows As List(Of DataModel.Row) = GetReferencedRowList(Ifc2x3PrivateConstants.CColumnInnerBoundaries)
            ' A missing or empty reference list gives an empty result, never Nothing.
            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                For Each row As DataCube.DataModel.Row In rows
                    Dim wrapper = Factory.GetWrapper(row)
                    ' Rows whose wrapper is not an IfcCurve are dropped, so the result can be
                    ' shorter than the stored list: three rows with one non-curve give two items.
                    If TypeOf (wrapper) Is IfcCurve Then
                        result.Add(CType(wrapper, IfcCurve))
                    End If
                Next
            End If
            Return result
        End Get
        Set(value As List(Of IfcCurve))
            Dim rows As New List(Of DataModel.Row)
            ' The rows are handed over in the order given; an empty list passes an empty row list,
            ' and a Nothing list throws before anything is written.
            For Each item In value
                rows.Add(item.Row)
            Next
            SetReferencedRowList(Ifc2x3PrivateConstants.CColumnInnerBoundaries, rows)
        End Set
    End Property

#End Region

End Class
End Namespace
