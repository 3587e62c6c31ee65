Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <summary>
    ''' Holds a list of IfcMaterial references on one row.
    ''' </summary>
    Public Class IfcMaterialList
        Inherits Ifc2x3Base

        ''' <summary>
        ''' Creates a wrapper object using a row returned by the Core.DataCube package.
        ''' </summary>
        ''' <param name="row"></param>
        Public Sub New(row As Simplebim.Developer.Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Creates a new, unregistered instance. Use Registry.Add() after
        ''' setting the properties to add this instance to the DataModel.
        ''' </summary>
        ''' <param name="model"></param>
        Public Sub New(model As Simplebim.Developer.Core.DataCube.DataModel.Model)
            Dim tbl = model.Tables(Ifc2x3TableNames.IfcMaterialList)
            SetTable(tbl, False)
        End Sub

        ''' <summary>
        ''' List of materials.
        ''' </summary>
        Public Property Materials() As List(Of IfcMaterial)
            Get
                ' Rebuilt on every read, so editing the returned list does not touch the model. An
                ' empty or absent reference list gives an empty list.
                Dim lst As New List(Of IfcMaterial)
                Dim rows = GetReferencedRowList(Ifc2x3AttributeNames.Materials)
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    For Each rowItem In rows
                        Dim obj = Factory.GetWrapper(rowItem)
                        ' Entries that are not IfcMaterial are skipped, so Count can be lower than
                        ' the stored reference count.
                        If obj IsNot Nothing AndAlso TypeOf obj Is IfcMaterial Then
                            lst.Add(DirectCast(obj, IfcMaterial))
                        End If
                    Next
                End If
                Return lst
            End Get
            Set(value As List(Of IfcMaterial))
                Dim rows As New List(Of Simplebim.Developer.Core.DataCube.DataModel.Row)
                ' The value must not be Nothing nor contain Nothing; an empty list passes an empty
                ' row list.
                For Each obj In value
                    rows.Add(obj.Row)
                Next
                SetReferencedRowList(Ifc2x3AttributeNames.Materials, rows)
            End Set
        End Property
    End Class
End Namespace
