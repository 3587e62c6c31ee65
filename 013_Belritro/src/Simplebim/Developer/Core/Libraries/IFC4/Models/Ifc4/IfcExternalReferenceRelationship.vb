' Wraps a data-cube Row as an external reference relationship with one referenced object and a
' list of related objects. Reads turn stored rows into wrappers through Factory.GetWrapper and
' keep only the expected type. Writes take each object's Row and store it.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcExternalReferenceRelationship
    Inherits IfcResourceLevelRelationship

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub
    Sub New(model As Model)
        MyBase.New(True)
        Dim tbl As Table
        tbl = model.Tables(__CTE3)
        SetTable(tbl, False)
    End Sub

    Public Property RelatingReference As IfcExternalReference
        Set(value As IfcExternalReference)
            ' Passing Nothing throws here, because value.Row is read before anything is stored.
            SetReferencedRow(__CTE4, value.Row)
        End Set
        Get
            Dim obj = Factory.GetWrapper(GetReferencedRow(__CTE4))
            If Not obj Is Nothing AndAlso TypeOf obj Is IfcExternalReference Then
                Return obj
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public Property RelatedResourceObjects As List(Of Ifc4Base)
        Set(value As List(Of Ifc4Base))
            Dim rowList As New List(Of Row)
            For Each obj In value
                rowList.Add(obj.Row)
            Next
            SetReferencedRowList(__CTE6, rowList)
        End Set
        Get
            ' A new list is built on every read and is never Nothing, so edits to it are not
            ' stored. Assign a whole list to change the references.
            Dim objList As New List(Of Ifc4Base)()
            Dim rowList = GetReferencedRowList(__CTE6)
            If Not rowList Is Nothing AndAlso rowList.Count > 0 Then
                For Each row As Row In rowList
                    Dim obj = Factory.GetWrapper(row)
                    If Not obj Is Nothing AndAlso TypeOf obj Is Ifc4Base Then
                        objList.Add(obj)
                    End If
                Next
            End If
            Return objList
        End Get
    End Property

End Class

End Namespace
