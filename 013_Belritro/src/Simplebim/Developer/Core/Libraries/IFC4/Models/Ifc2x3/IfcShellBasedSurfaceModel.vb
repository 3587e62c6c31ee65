' Presents an IfcShellBasedSurfaceModel row as a typed object whose only own member is the
' SbsmBoundary list of referenced rows, handed out as untyped Ifc2x3Base wrappers.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcShellBasedSurfaceModel
        Inherits IfcGeometricRepresentationItem

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table = model.Tables("IfcShellBasedSurfaceModel")
            SetTable(table, False)
        End Sub


        Public Property SbsmBoundary As List(Of Ifc2x3Base)
            Get
                Dim list = New List(Of Ifc2x3Base)
                Dim sourceList = GetReferencedRowList("SbsmBoundary")
                If sourceList IsNot Nothing AndAlso sourceList.Count > 0 Then
                    For Each sourceItem In sourceList
                        ' There is no TryCast here, so any wrapper type is accepted and only
                        ' Nothing results are skipped; callers must test the runtime type
                        ' themselves.
                        Dim dtoItem = Factory.GetWrapper(sourceItem)
                        If dtoItem IsNot Nothing Then
                            list.Add(dtoItem)
                        End If
                    Next
                End If
                Return list
            End Get
            Set(value As List(Of Ifc2x3Base))
                Dim list = New List(Of Row)
                ' Each element must be non-Nothing, since its Row is read to build the stored list
                ' in the given order.
                For Each Dto In value
                    list.Add(Dto.Row)
                Next
                SetReferencedRowList("SbsmBoundary", list)
            End Set
        End Property

    End Class

End Namespace
