' Wraps one row of a model's IfcMaterialLayerSet table as a typed object. The Row constructor
' adopts an existing row, and the Model constructor binds to the table. Reading the layer list
' turns each referenced row into a wrapper through Factory. Writing it stores the wrappers' rows
' again. Name and description go through the base class's string helpers.
Imports System.Collections.Generic
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Exceptions
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
''' <summary>
''' Template generated class to wrap a DataModel.Row object with IFC4 concepts
''' </summary>
Public Class IfcMaterialLayerSet
    Inherits IfcMaterialDefinition

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        ' No Row is passed to this constructor; the wrapper is tied to the table found under the
        ' IfcMaterialLayerSet key of model.Tables.
        Dim tdef As Table = model.Tables!IfcMaterialLayerSet
        SetTable(tdef, False)
    End Sub

    ''' <summary>
    ''' Map property to table IfcMaterialLayerSet, MaterialLayers
    ''' </summary>
    Public Property MaterialLayers As List(Of IfcMaterialLayer)
        Get
            ' A new list is built on each read, so adding to or removing from it changes nothing
            ' in the model until the list is assigned back.
            Dim list As New List(Of IfcMaterialLayer)()
            Dim rowl = GetReferencedRowList("MaterialLayers")
            If rowl IsNot Nothing AndAlso rowl.Count > 0 Then
                For Each r In rowl
                    Dim w1 = Factory.GetWrapper(r)
                    ' Wrappers of any other type are dropped, so three referenced rows with one of
                    ' another type give two layers.
                    If w1 IsNot Nothing AndAlso TypeOf (w1) Is IfcMaterialLayer Then list.Add(CType(w1, IfcMaterialLayer))
                Next
            End If
            Return list
        End Get
        Set(value As List(Of IfcMaterialLayer))
            Dim rows As New List(Of Row)()
            ' value and each of its items must not be Nothing, since every item's Row is read; the
            ' list order carries over to the stored rows.
            For Each r In value
                rows.Add(r.Row)
            Next
            SetReferencedRowList("MaterialLayers", rows)
        End Set
    End Property

    ''' <summary>
    ''' Map property to table IfcMaterialLayerSet, LayerSetName
    ''' </summary>
    Public Property LayerSetName As String
        Get
            Return GetStringValue("LayerSetName")
        End Get
        Set(value As String)
            SetStringValueIfChanged("LayerSetName", value)
        End Set
    End Property

    ''' <summary>
    ''' Map property to table IfcMaterialDefinition, Description
    ''' </summary>
    Public Property Description As String
        Get
            Return GetStringValue("Description")
        End Get
        Set(value As String)
            SetStringValueIfChanged("Description", value)
        End Set
    End Property

End Class
End Namespace
