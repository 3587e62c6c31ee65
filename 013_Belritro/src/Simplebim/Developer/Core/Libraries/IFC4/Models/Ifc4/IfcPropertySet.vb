Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
''' <summary>
''' Wraps an IfcPropertySet row whose HasProperties field is a list of referenced rows. The list is
''' exposed as IfcProperty wrappers built through the factory.
''' </summary>
Public Class IfcPropertySet
    Inherits IfcPropertySetDefinition
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table = model.Tables(TableIds.IfcPropertySet)
        SetTable(table, False)
    End Sub

    Public Property HasProperties As List(Of IfcProperty)
        Get
            ' A new list is built on each read, so adding to or removing from the returned list
            ' does not change the row; assign the list back through the setter instead.
            Dim list As New List(Of IfcProperty)
            Dim rowList = Me.GetReferencedRowList(FieldIds.IfcPropertySet.HasProperties)
            If rowList IsNot Nothing AndAlso rowList.Count > 0 Then
                For Each row As Row In rowList
                    Dim tmp = Me.Factory.GetWrapper(row)
                    ' Rows with no wrapper, or whose wrapper is not an IfcProperty, are skipped,
                    ' so the result can be shorter than the stored list.
                    If tmp IsNot Nothing AndAlso TypeOf tmp Is IfcProperty Then
                        list.Add(DirectCast(tmp, IfcProperty))
                    End If
                Next
            End If
            Return list
        End Get
        Set(value As List(Of IfcProperty))
            ' Rows are stored in the order of value, and duplicates are kept; value and its
            ' elements must not be Nothing.
            Dim rowList = New List(Of Row)
            For Each element In value
                rowList.Add(element.Row)
            Next
            Me.SetReferencedRowList(FieldIds.IfcPropertySet.HasProperties, rowList)
        End Set
    End Property
End Class
End Namespace
