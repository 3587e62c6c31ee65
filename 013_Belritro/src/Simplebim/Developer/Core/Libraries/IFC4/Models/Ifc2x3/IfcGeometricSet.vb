' Wraps a data-cube row as a geometric set whose single attribute is a list of referenced rows.
' Reading converts each stored row to its wrapper, and writing turns wrappers back into rows.
' IfcGeometricCurveSet inherits this behaviour unchanged.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3


Public Class IfcGeometricSet
    Inherits IfcGeometricRepresentationItem


    Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    Sub New(model as Model)
        MyBase.New(True)
        Dim o As Table = model.Tables("")
        SetTable(o, False)
    End Sub

    ''' <summary>
    ''' The getter builds a new list on each call, so adding to or removing from the returned list
    ''' leaves the model unchanged; write the changes back by assigning the list.
    ''' </summary>
    Public Property Elements As List(Of Ifc2x3Base)
        Get
            Dim result As New List(Of Ifc2x3Base)
            Dim ifcRows = GetReferencedRowList("Elements")
            ' A missing or empty reference list gives an empty list, never Nothing.
            If(ifcRows IsNot Nothing AndAlso ifcRows.Count>0) Then
                For Each ifcRow In ifcRows
                    Dim ifcWrapper = Factory.GetWrapper(ifcRow)
                    ' Rows that wrap to Nothing are skipped. For example, three stored references
                    ' with one unwrappable row read back as two elements.
                    If(ifcWrapper IsNot Nothing AndAlso TypeOf ifcWrapper Is Ifc2x3Base)
                        result.Add(ifcWrapper)
                    End If
                Next
            End If
            Return result
        End Get
        Set(value As List(Of Ifc2x3Base))
            ' Replaces the whole stored list with the given wrappers' rows in their current order.
            Dim ifcRows As New List(Of Row)
            For Each c In value
                ifcRows.Add(c.Row)
            Next
            SetReferencedRowList("Elements", ifcRows)
        End Set
    End Property
End Class

End Namespace
