' Wraps a row as a composite curve whose Segments are an ordered list of IfcCompositeCurveSegment
' wrappers, stored as referenced rows at attribute 13. A protected Boolean constructor forwards to
' the base, so subclasses can create a fresh wrapper and choose their own table. The model
' constructor here uses table 33.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcCompositeCurve
Inherits IfcBoundedCurve

#Region "Entities"
#Region "ENTITY DEFINITIONS"
    '# IFCCOMPOSITECURVE: SUBTYPE OF (IFCBOUNDEDCURVE);
#End Region
#Region "ATTRIBUTE DEFINITIONS"
    '# Segments             : LIST [1:?] OF IfcCompositeCurveSegment;
#End Region
#End Region

#Region "Constructors for Creating"
    Public Sub New(row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    Public Sub New(model As DataCube.DataModel.Model)
        MyBase.New(True)
        Dim table = model.Tables(33)
        SetTable(table, False)
    End Sub
#End Region

#Region "Row attributes"
#Region "IfcReferencing"

    Public Property Segments As List(Of IfcCompositeCurveSegment)
        Get
            Dim res As New List(Of IfcCompositeCurveSegment)
            Dim rowList = GetReferencedRowList(13)
            If rowList IsNot Nothing AndAlso rowList.Count > 0 Then
                For Each row As DataCube.DataModel.Row In rowList
                    Dim obj As Ifc2x3Base = Factory.GetWrapper(row)
                    ' Rows whose wrapper is missing or of another type are skipped, so the result
                    ' can be shorter than the stored row list; for example, three stored rows with
                    ' one unresolved give two segments.
                    If obj IsNot Nothing AndAlso TypeOf obj Is IfcCompositeCurveSegment Then res.Add(DirectCast(obj, IfcCompositeCurveSegment))
                Next
            End If
            Return res
        End Get
        Set(value As List(Of IfcCompositeCurveSegment))
            Dim rows As New List(Of DataCube.DataModel.Row)
            For Each obj In value
                ' The whole stored list is replaced, keeping the order of value; value must not be
                ' Nothing.
                rows.Add(obj.Row)
            Next
            SetReferencedRowList(13, rows)
        End Set
    End Property
#End Region

#End Region

End Class
End Namespace
