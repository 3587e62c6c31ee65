' Wraps an edge loop whose ordered list of oriented edges is stored as a list of referenced rows.
' The getter converts rows to wrappers, and the setter converts wrappers back to rows.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcEdgeLoop
    Inherits IfcLoop

#Region "CONSTRUCTORS"
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
    Public Sub New(ByVal model As Model)
        MyBase.New(True)
        Dim t = model.Tables(TABLE_IFCEDGELOOP)
        SetTable(t, False)
    End Sub
#End Region

#Region "PROPERTIES"
    Public Property EdgeList As List(Of IfcOrientedEdge)
        Get
            ' A fresh list is built on each Get, so changing the returned list leaves the model
            ' untouched; assign it back through the setter to store it.
            Dim myResult As New List(Of IfcOrientedEdge)
            Dim myList = GetReferencedRowList(COL_IFCEDGELOOP_EDGELIST)
            ' A missing or empty stored list gives an empty result, never Nothing.
            If Not myList Is Nothing AndAlso myList.Count > 0 Then
                For Each lRow As Row In myList
                    Dim lWrapper = Factory.GetWrapper(lRow)
                    ' Rows whose wrapper is Nothing or not an IfcOrientedEdge are skipped: stored
                    ' rows r1, r2, r3 with r2 wrapping another type return two edges, in order.
                    If Not lWrapper Is Nothing AndAlso TypeOf lWrapper Is IfcOrientedEdge Then
                        myResult.Add(lWrapper)
                    End If
                Next
            End If
            Return myResult
        End Get
        Set(ByVal value As List(Of IfcOrientedEdge))
            Dim myList As New List(Of Row)
            ' Order is kept. A Nothing list, or a Nothing element, throws NullReferenceException.
            For Each lValue As IfcOrientedEdge In value
                myList.Add(lValue.Row)
            Next
            SetReferencedRowList(COL_IFCEDGELOOP_EDGELIST, myList)
        End Set
    End Property
#End Region

End Class
End Namespace
