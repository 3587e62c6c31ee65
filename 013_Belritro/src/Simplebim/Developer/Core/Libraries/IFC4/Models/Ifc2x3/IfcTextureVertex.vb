' Wraps a texture vertex row and exposes its Coordinates attribute as a list of doubles, read and
' written by attribute index through the base-class list accessors.
Option Explicit On

Imports System.Collections.Generic
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3


    ''' <summary>
    ''' IfcTextureVertex
    ''' </summary>
    Public Class IfcTextureVertex
        Inherits Ifc2x3Base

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
            ' The base parameterless constructor runs implicitly here. The row's table is then
            ' taken from model.Tables at the integer of ObjectType.IfcTextureVertex.
            Dim table As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table = model.Tables(CInt(ObjectType.IfcTextureVertex))
            Me.SetTable(table, False)
        End Sub

        ''' <summary>
        ''' IfcTextureVertex.Coordinates
        ''' </summary>
        Public Property Coordinates As List(Of Double)
            Get
                Return GetDoubleValueList(CInt(IfcTextureVertexAttribute.Coordinates))
            End Get
            Set(value As List(Of Double))
                ' The whole coordinate list is handed over in one call rather than element by
                ' element.
                SetDoubleValueList(CInt(IfcTextureVertexAttribute.Coordinates), value)
            End Set
        End Property


    End Class


End Namespace
