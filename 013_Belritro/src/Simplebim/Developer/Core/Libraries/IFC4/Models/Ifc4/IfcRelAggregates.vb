' Wraps an aggregation relationship row that links one RelatingObject to a list of RelatedObjects
' by referenced rows. Reads turn each referenced row into a wrapper with Factory.GetWrapper and
' keep only IfcObjectDefinition results; writes store the Row of each given wrapper.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcRelAggregates
    Inherits IfcRelDecomposes

    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
    Public Sub New(ByVal model As Model)
        MyBase.New(True)
        Dim modelTable As Table = model.Tables(IfcTables.ifcrelaggregates)
        SetTable(modelTable, False)
    End Sub
    Public Property RelatingObject As IfcObjectDefinition
        Get
            Dim result As IfcObjectDefinition
            Dim w As Ifc4Base = Factory.GetWrapper(GetReferencedRow("RelatingObject"))
            ' A Nothing wrapper or one of another type ends as Nothing instead of a failed cast.
            If Not w Is Nothing AndAlso TypeOf w Is IfcObjectDefinition Then
                result = CType(w, IfcObjectDefinition)
            Else
                result = Nothing
            End If
            Return result
        End Get
        Set(value As IfcObjectDefinition)
            SetReferencedRow("RelatingObject", value.Row)
        End Set
    End Property

    Public Property RelatedObjects As List(Of IfcObjectDefinition)
        Get
            ' A fresh list is built on every read, so editing it changes nothing stored; assign a
            ' list back to store changes.
            Dim result As New List(Of IfcObjectDefinition)
            Dim rowList As List(Of Row) = GetReferencedRowList("RelatedObjects")
            Dim w As Ifc4Base
            ' A Nothing or empty row list yields an empty list, never Nothing.
            If Not rowList Is Nothing AndAlso rowList.Count > 0 Then
                For Each rowItem As Row In rowList
                    w = Factory.GetWrapper(rowItem)
                    ' Rows that do not wrap to IfcObjectDefinition are dropped: stored [A, B, C]
                    ' with B wrapping to another type reads back as [A, C].
                    If Not w Is Nothing AndAlso TypeOf w Is IfcObjectDefinition Then
                        result.Add(CType(w, IfcObjectDefinition))
                    End If
                Next
            End If
            Return result
        End Get
        Set(value As List(Of IfcObjectDefinition))
            Dim rowList As New List(Of Row)
            For Each w As IfcObjectDefinition In value
                rowList.Add(w.Row)
            Next
            ' Replaces the whole reference list, keeping the order given.
            SetReferencedRowList("RelatedObjects", rowList)
        End Set
    End Property

End Class
End Namespace
