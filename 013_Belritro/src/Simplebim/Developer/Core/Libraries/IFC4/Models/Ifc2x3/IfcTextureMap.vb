' Wraps a texture map row whose TextureMaps attribute holds a list of row references. The getter
' turns each referenced row into a wrapper through Factory.GetWrapper and keeps only
' IfcVertexBasedTextureMap instances. The setter maps the wrappers back to their rows and stores
' the whole list at once.
Option Explicit On

Imports System.Collections.Generic
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3


    ''' <summary>
    ''' IfcTextureMap
    ''' </summary>
    Public Class IfcTextureMap
        Inherits IfcTextureCoordinate

        ''' <summary>
        ''' Standard constructor for bound DataModel-Rows.
        ''' </summary>
        Public Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Constructor for a standalone object 
        ''' not bound to a Model.
        ''' </summary>
        Public Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
            MyBase.New(True)
            Dim table As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table = model.Tables(CInt(ObjectType.IfcTextureMap))
            Me.SetTable(table, False)
        End Sub

        ''' <summary>
        ''' IfcTextureMap.TextureMaps
        ''' </summary>
        Public Property TextureMaps As List(Of IfcVertexBasedTextureMap)
            Get
                ' A new list is built on every read, so adding to it or removing from it changes
                ' nothing in the model until it is assigned back through the setter.
                Dim result As New List(Of IfcVertexBasedTextureMap)
                Dim rows As List(Of Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row) = GetReferencedRowList(CInt(IfcTextureMapAttribute.TextureMaps))
                If Not (rows Is Nothing) AndAlso rows.Count > 0 Then
                    For Each row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row In rows
                        Dim wrapper As Ifc2x3Base = Factory.GetWrapper(row)
                        ' Rows that wrap to Nothing or to another type are dropped. With three
                        ' referenced rows, where one gives Nothing and one gives another type, the
                        ' result holds one item.
                        If Not (wrapper Is Nothing) AndAlso TypeOf (wrapper) Is IfcVertexBasedTextureMap Then
                            result.Add(CType(wrapper, IfcVertexBasedTextureMap))
                        End If
                    Next row
                End If
                Return result
            End Get
            Set(value As List(Of IfcVertexBasedTextureMap))
                Dim rows As New List(Of Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
                ' The value must be a list rather than Nothing, and each item must be non-Nothing
                ' because its Row is read. An empty list stores an empty reference list.
                For Each item As IfcVertexBasedTextureMap In value
                    rows.Add(item.Row)
                Next
                SetReferencedRowList(CInt(IfcTextureMapAttribute.TextureMaps), rows)
            End Set
        End Property


    End Class


End Namespace
