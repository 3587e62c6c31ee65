' Wraps a nesting relationship row: one relating object definition and a list of related ones. The
' relating side resolves a single row to a typed wrapper. The related side turns each stored row
' into a wrapper and keeps only IfcObjectDefinition instances, and its setter converts wrappers
' back to rows in the same order.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Namespace  Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcRelNests
    Inherits IfcRelDecomposes


    Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    Sub New(ByVal model As Model)
        MyBase.New(True)
        ' Picks the nesting table from the model, so this depends on the model holding a table
        ' under that key.
        Dim table As Table = model.Tables(IFCConstants.IFCRELNESTS)
        SetTable(table, False)
    End Sub

    ''' <summary>
    ''' RelatingObject : IfcObjectDefinition
    ''' </summary>
    Public Property RelatingObject() As IfcObjectDefinition
        Get
            Dim wrapper As Ifc4Base = Factory.GetWrapper(GetReferencedRow(IFCRELNESTS.RELATINGOBJECT))
            ' A row that resolves to a different type is treated the same as a missing one.
            If Not wrapper Is Nothing AndAlso TypeOf wrapper Is IfcObjectDefinition Then
                Return DirectCast(wrapper, IfcObjectDefinition)
            End If
            Return Nothing
        End Get
        Set(value As IfcObjectDefinition)
            SetReferencedRow(IFCRELNESTS.RELATINGOBJECT, value.Row)
        End Set
    End Property

    ''' <summary>
    ''' RelatedObjects : SET [1:?] OF IfcObjectDefinition
    ''' </summary>
    Public Property RelatedObjects() As List(Of IfcObjectDefinition)
        Get
            Dim objects As New List(Of IfcObjectDefinition)
            Dim list As List(Of Row) = GetReferencedRowList(IFCRELNESTS.RELATEDOBJECTS)
            ' Skipping the loop on an empty or missing list leaves objects empty, and that empty
            ' list is what gets returned.
            If Not list Is Nothing AndAlso list.Count > 0 Then
                Dim wrapper As Ifc4Base
                For Each row As Row In list
                    wrapper = Factory.GetWrapper(row)
                    If Not wrapper Is Nothing Then
                        ' Because of this filter, the returned count can be lower than the stored
                        ' count; for example, four rows with one that does not resolve give three
                        ' items.
                        If TypeOf wrapper Is IfcObjectDefinition Then
                            objects.Add(wrapper)
                        End If
                    End If
                Next
            End If
            Return objects
        End Get
        Set(value As List(Of IfcObjectDefinition))
            Dim list As New List(Of Row)
            ' Each item's Row is taken directly, so every entry in value must be something other
            ' than Nothing.
            For Each item In value
                list.Add(item.Row)
            Next
            SetReferencedRowList(IFCRELNESTS.RELATEDOBJECTS, list)
        End Set
    End Property

End Class
End Namespace
