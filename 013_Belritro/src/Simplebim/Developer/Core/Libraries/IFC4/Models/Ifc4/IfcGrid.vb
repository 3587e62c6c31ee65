' Wraps one grid record of the data model, exposing three axis lists and a predefined type that
' are read from and written to attribute keys on the underlying row instead of fields. Each axis
' list is rebuilt from the referenced rows on every read and written back as a whole list of rows,
' so callers change axes by assigning a complete list. An instance is made either around an
' existing Row or as a new object bound to a table of the given Model.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4


    Public Class IfcGrid
        Inherits IfcProduct
        '-------------------------------------------------------------------------------'
        '===============================================================================
        '   CONSTRUCTOR
        '===============================================================================
        Public Sub New(ByVal Row As Row)
            MyBase.New(Row)
        End Sub
        Public Sub New(model As Model)
            ' Chains with True, then binds this object to the model table under key 486156.
            MyBase.New(True)
            SetTable(model.Tables.Item(486156), False)
        End Sub


        '===============================================================================
        '   ATTRIBUTES
        '===============================================================================
        'ENTITY INHERITED ATTRIBUTES


        'ENTITY ATTRIBUTES
        Public Property UAxes() As List(Of IfcGridAxis)
            Get
                Dim lst As New List(Of IfcGridAxis)
                Dim rows = GetReferencedRowList(125654)
                ' Both a Nothing and an empty row list end with an empty list being returned,
                ' never Nothing.
                If Not rows Is Nothing AndAlso rows.Count > 0 Then
                    For Each _row In rows
                        Dim wrapper = Factory.GetWrapper(_row)
                        ' Rows with no wrapper, or whose wrapper is not an IfcGridAxis, are
                        ' skipped, so three referenced rows of which one wraps to another type
                        ' give a list of two axes.
                        If Not wrapper Is Nothing AndAlso TypeOf wrapper Is IfcGridAxis Then
                            lst.Add(wrapper)
                        End If
                    Next
                End If
                Return lst
            End Get
            Set(value As List(Of IfcGridAxis))
                ' Because the getter returns a fresh list, adding to it stores nothing; here each
                ' axis's Row is taken in order and the whole list is passed on, so every item must
                ' be non-Nothing.
                Dim lst As New List(Of Row)
                For Each item In value
                    lst.Add(item.Row)
                Next
                SetReferencedRowList(125654, lst)
            End Set
        End Property
        Public Property VAxes() As List(Of IfcGridAxis)
            Get
                Dim lst As New List(Of IfcGridAxis)
                ' VAxes and WAxes follow the same steps as UAxes, each under its own list key.
                Dim rows = GetReferencedRowList(130512)
                If Not rows Is Nothing AndAlso rows.Count > 0 Then
                    For Each _row In rows
                        Dim wrapper = Factory.GetWrapper(_row)
                        If Not wrapper Is Nothing AndAlso TypeOf wrapper Is IfcGridAxis Then
                            lst.Add(wrapper)
                        End If
                    Next
                End If
                Return lst
            End Get
            Set(value As List(Of IfcGridAxis))
                Dim lst As New List(Of Row)
                For Each item In value
                    lst.Add(item.Row)
                Next
                SetReferencedRowList(130512, lst)
            End Set
        End Property
        Public Property WAxes() As List(Of IfcGridAxis)
            Get
                Dim lst As New List(Of IfcGridAxis)
                Dim rows = GetReferencedRowList(130552)
                If Not rows Is Nothing AndAlso rows.Count > 0 Then
                    For Each _row In rows
                        Dim wrapper = Factory.GetWrapper(_row)
                        If Not wrapper Is Nothing AndAlso TypeOf wrapper Is IfcGridAxis Then
                            lst.Add(wrapper)
                        End If
                    Next
                End If
                Return lst
            End Get
            Set(value As List(Of IfcGridAxis))
                Dim lst As New List(Of Row)
                For Each item In value
                    lst.Add(item.Row)
                Next
                SetReferencedRowList(130552, lst)
            End Set
        End Property
        Public Property PredefinedType() As String
            Get
                Return GetStringValue(79838)
            End Get
            Set(value As String)
                SetStringValueIfChanged(79838, value)
            End Set
        End Property

        'ENTITY INVERSE ATTRIBUTES
    End Class


End Namespace
