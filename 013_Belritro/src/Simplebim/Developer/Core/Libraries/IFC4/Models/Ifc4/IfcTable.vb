' Wraps a table entity: a name string plus two ordered lists of referenced rows, exposed as typed
' lists of IfcTableRow and IfcTableColumn wrappers. Getters resolve each stored row through
' Factory.GetWrapper and keep only wrappers of the expected type. Setters turn the wrappers back
' into rows and replace the stored list. Lists are rebuilt on each read, so edits take effect only
' when the list is assigned back.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Reader

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcTable
        Inherits Ifc4Base

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            ' Uses the parameterless base constructor, unlike the solid and device classes, and
            ' then binds to the table.
            MyBase.New()


            Dim TheTable = model.Tables("_483272")
            SetTable(TheTable, False)
        End Sub


        Public Property Name As String
            Get
                Return GetStringValue("_58728")
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged("_58728", value)
            End Set
        End Property

        Public Property Rows As List(Of IfcTableRow)
            Get
                ' A fresh list is built on every read, so adding to or removing from the returned
                ' list changes nothing until it is assigned back through the setter.
                Dim TheList As New List(Of IfcTableRow)
                Dim RowList = GetReferencedRowList("_107614")
                ' A stored list that is Nothing or empty gives an empty result, never Nothing.
                If RowList IsNot Nothing AndAlso RowList.Count > 0 Then
                    For Each Item In RowList
                        Dim Entity = Factory.GetWrapper(Item)
                        ' Entries that wrap to Nothing or to another type are dropped. With three
                        ' stored rows where one wraps to a different type, the getter returns two,
                        ' and assigning that list back keeps only those two.
                        If Entity IsNot Nothing AndAlso TypeOf Entity Is IfcTableRow Then
                            TheList.Add(DirectCast(Entity, IfcTableRow))
                        End If
                    Next
                End If

                Return TheList
            End Get
            Set(ByVal value As List(Of IfcTableRow))
                Dim TheList As New List(Of Row)
                ' Items are mapped to rows in order; value itself and each item must not be
                ' Nothing, since both are dereferenced.
                For Each Item In value
                    TheList.Add(Item.Row)
                Next

                ' Replaces the whole stored list rather than appending to it.
                SetReferencedRowList("_107614", TheList)
            End Set
        End Property


        Public Property Columns As List(Of IfcTableColumn)
            Get
                Dim TheList As New List(Of IfcTableColumn)
                Dim RowList = GetReferencedRowList("_10212")
                If RowList IsNot Nothing AndAlso RowList.Count > 0 Then
                    For Each Item In RowList
                        Dim Entity = Factory.GetWrapper(Item)
                        ' Same filtering as Rows: wrappers that are not IfcTableColumn are
                        ' skipped, so a read-modify-write round trip can shorten the stored list.
                        If Entity IsNot Nothing AndAlso TypeOf Entity Is IfcTableColumn Then
                            TheList.Add(DirectCast(Entity, IfcTableColumn))
                        End If
                    Next
                End If

                Return TheList
            End Get
            Set(ByVal value As List(Of IfcTableColumn))
                Dim TheList As New List(Of Row)
                For Each Item In value
                    TheList.Add(Item.Row)
                Next

                SetReferencedRowList("_10212", TheList)
            End Set
        End Property
    End Class

End Namespace
