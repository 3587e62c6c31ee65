' Wraps a table row pairing a list of intersecting grid axes with a list of offset distances. Axes
' are stored as row references and turned into IfcGridAxis wrappers on each read. Distances pass
' straight through the base measure-list helpers.
Option Strict Off

Imports System.Collections.Generic
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
     
Public Class IfcVirtualGridIntersection
    Inherits Ifc2x3Base

    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
    
    Public Sub New(ByVal model As Model)
        ' No MyBase.New call appears, so the parameterless Ifc2x3Base constructor runs implicitly
        ' before the table is bound.
        Dim t As Table = model.Tables(1001020)
        SetTable(t, False)
    End Sub


    Public Property IntersectingAxes() As List(Of IfcGridAxis)
        Get
            Dim l As New List(Of IfcGridAxis)()
            Dim rl As List(Of Row) = GetReferencedRowList(1001090)
            If rl IsNot Nothing AndAlso rl.Count > 0 Then
                For Each r In rl
                    Dim wrapper = Factory.GetWrapper(r)
                    ' Rows that do not wrap to IfcGridAxis are dropped, so the result can be
                    ' shorter than the stored list.
                    If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcGridAxis Then l.Add(DirectCast(wrapper, IfcGridAxis))
                Next
            End If
            Return l
        End Get
        Set(value As List(Of IfcGridAxis))
            Dim rows As New List(Of Row)()
            ' The whole stored list is replaced in the given order; value and every axis in it
            ' must not be Nothing.
            For Each item In value
                rows.Add(item.Row)
            Next
            SetReferencedRowList(1001090, rows)
        End Set
    End Property


    Public Property OffsetDistances() As List(Of Double)
        Get
            Return GetMeasureValueList(1001194)
        End Get
        Set(value As List(Of Double))
            SetMeasureValueList(1001194, value)
        End Set
    End Property


End Class
End Namespace
