' Wraps a Row as a face whose Bounds are a list of IfcFaceBound wrappers. The list is rebuilt from
' stored rows on every read. On write, each bound's Row is collected in order and stored as one
' list.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcFace
    Inherits IfcTopologicalRepresentationItem

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub
    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub
    Sub New(model As Model)
        MyBase.New(True)
        Dim tbl As Table
        tbl = model.Tables(__CTE13)
        SetTable(tbl, False)
    End Sub

    Public Property Bounds As List(Of IfcFaceBound)
        Set(value As List(Of IfcFaceBound))
            Dim rowList As New List(Of Row)
            For Each obj In value
                rowList.Add(obj.Row)
            Next
            ' A Nothing list or a Nothing element throws before anything is stored, since the loop
            ' reads each element's Row first.
            SetReferencedRowList(__CTE74, rowList)
        End Set
        Get
            Dim objList As New List(Of IfcFaceBound)()
            Dim rowList = GetReferencedRowList(__CTE74)
            If Not rowList Is Nothing AndAlso rowList.Count > 0 Then
                For Each row As Row In rowList
                    Dim obj = Factory.GetWrapper(row)
                    If Not obj Is Nothing AndAlso TypeOf obj Is IfcFaceBound Then
                        objList.Add(obj)
                    End If
                Next
            End If
            Return objList
        End Get
    End Property

End Class

End Namespace
