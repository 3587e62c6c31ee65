' Wraps a Row as a face-based surface model holding a list of IfcConnectedFaceSet wrappers. It has
' no protected Boolean constructor, so it is built only from a row or from a model's table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcFaceBasedSurfaceModel
    Inherits IfcGeometricRepresentationItem

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Sub New(model As Model)
        MyBase.New(True)
        Dim tbl As Table
        tbl = model.Tables(__CTE17)
        SetTable(tbl, False)
    End Sub

    Public Property FbsmFaces As List(Of IfcConnectedFaceSet)
        Set(value As List(Of IfcConnectedFaceSet))
            Dim rowList As List(Of Row) = New List(Of Row)()

            For Each obj In value
                rowList.Add(obj.Row)
            Next

            SetReferencedRowList(__CTE18, rowList)
        End Set
        Get
            Dim objList As List(Of IfcConnectedFaceSet) = New List(Of IfcConnectedFaceSet)()
            Dim rowList As List(Of Row) = GetReferencedRowList(__CTE18)

            If Not rowList Is Nothing AndAlso rowList.Count > 0 Then
                For Each row As Row In rowList
                    Dim obj As Object = Factory.GetWrapper(row)

                    ' Rows whose wrapper is Nothing or of another type are skipped, so the result
                    ' can be shorter than the stored row list. For example, three stored rows, one
                    ' of which wraps to a different type, give two faces.
                    If Not obj Is Nothing AndAlso TypeOf obj Is IfcConnectedFaceSet Then
                        objList.Add(obj)
                    End If
                Next
            End If

            Return objList
        End Get
    End Property

End Class

End Namespace
