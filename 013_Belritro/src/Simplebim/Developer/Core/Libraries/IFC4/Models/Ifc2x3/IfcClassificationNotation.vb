' Wraps a data-model row as a classification notation whose only attribute is an ordered list of
' facet objects. An existing row is wrapped by the row constructor. The model constructor starts
' an empty wrapper and attaches it to the model's table 13. NotationFacets reads the referenced
' rows at attribute 13 and turns each into a wrapper through Factory. Writing NotationFacets
' replaces the stored references with the rows of the given facets.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcClassificationNotation
Inherits Ifc2x3Base

#Region "Entities"
#Region "ENTITY DEFINITIONS"
    '# IFCCLASSIFICATIONNOTATION
#End Region
#Region "ATTRIBUTE DEFINITIONS"
    '# NotationFacets: LIST [1:?] OF IfcClassificationNotationFacet
#End Region
#End Region

#Region "Constructors for Creating"
    Public Sub New(row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As DataCube.DataModel.Model)
        MyBase.New()
        Dim table = model.Tables(13)
        SetTable(table, False)
    End Sub
#End Region

#Region "Row attributes"

#Region "IfcReferencing"
    Public Property NotationFacets As List(Of IfcClassificationNotationFacet)
        Get
            ' A fresh list is built on each read, so adding to or removing from it changes nothing
            ' stored; assign the list back through the setter to keep changes.
            Dim res As New List(Of IfcClassificationNotationFacet)
            Dim rowList = GetReferencedRowList(13)
            If rowList IsNot Nothing AndAlso rowList.Count > 0 Then
                For Each row As DataCube.DataModel.Row In rowList
                    Dim obj As Ifc2x3Base = Factory.GetWrapper(row)
                    If obj IsNot Nothing AndAlso TypeOf obj Is IfcClassificationNotationFacet Then res.Add(DirectCast(obj, IfcClassificationNotationFacet))
                Next
            End If
            Return res
        End Get
        Set(value As List(Of IfcClassificationNotationFacet))
            Dim rows As New List(Of DataCube.DataModel.Row)
            ' value must not be Nothing, since the loop reads it directly; the order of value
            ' becomes the stored order.
            For Each obj In value
                rows.Add(obj.Row)
            Next
            SetReferencedRowList(13, rows)
        End Set
    End Property
#End Region
#End Region
End Class
End Namespace
