' Wrapper for a relationship between one classification item and a list of related items. The
' single reference goes through GetReferencedRow and SetReferencedRow. The list is turned into
' wrappers on each read and back into rows on each write.
Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcClassificationItemRelationship
    Inherits Ifc2x3Base

    Public Sub New(ByVal row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    Public Sub New(ByVal model As DataCube.DataModel.Model)
        MyBase.New()
        Dim tbl = model.Tables("IfcClassificationItemRelationship")
        Me.SetTable(tbl, False)
    End Sub

    Public Property RelatingItem() As IfcClassificationItem
        Get
            Return TryCast(Factory.GetWrapper(Me.GetReferencedRow("RelatingItem")), IfcClassificationItem)
        End Get
        Set(ByVal Value As IfcClassificationItem)
            ' Value.Row is read without a check, so a relating item must be given.
            Me.SetReferencedRow("RelatingItem", Value.Row)
        End Set
    End Property

    Public Property RelatedItems() As System.Collections.Generic.List(Of IfcClassificationItem)
        Get
            ' A new list is built on every read, so adding to or removing from it does not change
            ' the row; assign a list through the setter instead.
            Dim items = New List(Of IfcClassificationItem)
            Dim refs As List(Of DataModel.Row) = Me.GetReferencedRowList("RelatedItems")
            If refs IsNot Nothing AndAlso refs.Count > 0 Then
                For Each row As DataCube.DataModel.Row In refs
                    Dim wrapper = Factory.GetWrapper(row)
                    ' Rows whose wrapper is missing or of another type are skipped. For example,
                    ' three referenced rows of which one wraps as something else give a list of
                    ' two.
                    If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcClassificationItem Then
                        items.Add(DirectCast(wrapper, IfcClassificationItem))
                    End If
                Next
            End If
            ' If there are no references, the result is an empty list rather than Nothing.
            Return items
        End Get
        Set(ByVal Value As System.Collections.Generic.List(Of IfcClassificationItem))
            ' The setter replaces the whole stored list. An empty Value stores an empty row list,
            ' and a Value of Nothing fails in the For Each loop.
            Dim refs = New List(Of DataCube.DataModel.Row)
            For Each item In Value
                ' Each item's Row is read, so the list must not contain Nothing.
                refs.Add(item.Row)
            Next
            Me.SetReferencedRowList("RelatedItems", refs)
        End Set
    End Property

End Class
End Namespace
