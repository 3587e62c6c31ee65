' Extends IfcFacetedBrep with a list of IfcClosedShell voids. Its row constructor has no modifier
' and so is Public by default. The model constructor goes through the parent's protected Boolean
' constructor to set only this class's table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcFacetedBrepWithVoids
    Inherits IfcFacetedBrep

    Sub New(row As Row)
        MyBase.New(row)
    End Sub
    Sub New(model As Model)
        MyBase.New(True)
        Dim tbl As Table
        tbl = model.Tables(__CTE34)
        SetTable(tbl, False)
    End Sub

    Public Property Voids As List(Of IfcClosedShell)
        Set(value As List(Of IfcClosedShell))
            Dim rowList As New List(Of Row)
            For Each obj In value
                rowList.Add(obj.Row)
            Next
            SetReferencedRowList(__CTE79, rowList)
        End Set
        Get
            ' A fresh list that is never Nothing is returned. Changes to it are stored only after
            ' assigning it back through the setter.
            Dim objList As New List(Of IfcClosedShell)()
            Dim rowList = GetReferencedRowList(__CTE79)
            If Not rowList Is Nothing AndAlso rowList.Count > 0 Then
                For Each row As Row In rowList
                    Dim obj = Factory.GetWrapper(row)
                    If Not obj Is Nothing AndAlso TypeOf obj Is IfcClosedShell Then
                        objList.Add(obj)
                    End If
                Next
            End If
            Return objList
        End Get
    End Property

End Class

End Namespace
