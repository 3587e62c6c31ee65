' Wraps a table row holding two reference lists, texture vertices and texture points, stored as
' rows and turned into typed wrappers when read. Each getter builds a fresh list on every call, so
' edits to a returned list reach the model only when the list is assigned back through the setter,
' which replaces the whole stored list.
Option Strict Off

Imports System.Collections.Generic
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
     
Public Class IfcVertexBasedTextureMap
    Inherits Ifc2x3Base

    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
    
    ''' <summary>
    ''' No MyBase.New call appears, so the parameterless Ifc2x3Base constructor runs implicitly
    ''' before SetTable binds the table.
    ''' </summary>
    Public Sub New(ByVal model As Model)
        Dim t As Table = model.Tables(1255672)
        SetTable(t, False)
    End Sub


    Public Property TextureVertices() As List(Of IfcTextureVertex)
        Get
            Dim l As New List(Of IfcTextureVertex)()
            Dim rl As List(Of Row) = GetReferencedRowList(1292862)
            If rl IsNot Nothing AndAlso rl.Count > 0 Then
                ' Rows whose wrapper is not an IfcTextureVertex are skipped, so three stored rows
                ' with one of another type give a list of two.
                For Each r In rl
                    Dim wrapper = Factory.GetWrapper(r)
                    If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcTextureVertex Then l.Add(DirectCast(wrapper, IfcTextureVertex))
                Next
            End If
            Return l
        End Get
        Set(value As List(Of IfcTextureVertex))
            Dim rows As New List(Of Row)()
            For Each item In value
                rows.Add(item.Row)
            Next
            SetReferencedRowList(1292862, rows)
        End Set
    End Property


    Public Property TexturePoints() As List(Of IfcCartesianPoint)
        Get
            Dim l As New List(Of IfcCartesianPoint)()
            Dim rl As List(Of Row) = GetReferencedRowList(1292960)
            If rl IsNot Nothing AndAlso rl.Count > 0 Then
                For Each r In rl
                    Dim wrapper = Factory.GetWrapper(r)
                    If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcCartesianPoint Then l.Add(DirectCast(wrapper, IfcCartesianPoint))
                Next
            End If
            Return l
        End Get
        Set(value As List(Of IfcCartesianPoint))
            ' Order is kept as given; value and each item in it must not be Nothing.
            Dim rows As New List(Of Row)()
            For Each item In value
                rows.Add(item.Row)
            Next
            SetReferencedRowList(1292960, rows)
        End Set
    End Property


End Class
End Namespace
