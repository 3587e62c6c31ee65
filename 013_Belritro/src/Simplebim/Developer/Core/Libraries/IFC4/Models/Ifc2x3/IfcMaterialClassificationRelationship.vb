Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <summary>
    ''' Supplies additional information about the classifications of a material.
    ''' </summary>
    ''' <remarks>
    ''' Often this relationship is between one material and a list of classifications (see also IfcClassification) from different sources.
    ''' </remarks>
    ''' <sincever>1.5</sincever>
    Public Class IfcMaterialClassificationRelationship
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
            Dim tbl = model.Tables(Ifc2x3TableNames.IfcMaterialClassificationRelationship)
            SetTable(tbl, False)
        End Sub

        ''' <summary>
        ''' List of classifications used to classify the material.
        ''' </summary>
        Public Property MaterialClassifications() As List(Of Ifc2x3Base)
            Get
                ' A fresh list is built on every read, so adding to or removing from the returned
                ' list does not change the model; assign a whole list to the setter instead.
                Dim lst As New List(Of Ifc2x3Base)
                Dim rows = GetReferencedRowList(Ifc2x3AttributeNames.MaterialClassifications)
                ' A null or empty row list yields an empty list, never Nothing.
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    For Each rowItem In rows
                        Dim obj = Factory.GetWrapper(rowItem)
                        ' Rows without a wrapper are skipped, so the result can be shorter than
                        ' the stored reference list; order follows the stored rows.
                        If obj IsNot Nothing AndAlso TypeOf obj Is Ifc2x3Base Then
                            lst.Add(obj)
                        End If
                    Next
                End If
                Return lst
            End Get
            Set(value As List(Of Ifc2x3Base))
                Dim rows As New List(Of Simplebim.Developer.Core.DataCube.DataModel.Row)
                ' The value must not be Nothing and must hold no Nothing entries, or this loop
                ' throws. An empty list passes an empty row list; duplicates are passed on as
                ' repeated rows.
                For Each obj In value
                    rows.Add(obj.Row)
                Next
                SetReferencedRowList(Ifc2x3AttributeNames.MaterialClassifications, rows)
            End Set
        End Property

        ''' <summary>
        ''' Material classified by this relationship.
        ''' </summary>
        Public Property ClassifiedMaterial As IfcMaterial
            Get
                Dim obj = Factory.GetWrapper(GetReferencedRow(Ifc2x3AttributeNames.ClassifiedMaterial))
                If obj IsNot Nothing AndAlso TypeOf obj Is IfcMaterial Then
                    Return DirectCast(obj, IfcMaterial)
                Else
                    Return Nothing
                End If
            End Get
            Set(value As IfcMaterial)
                ' The value must not be Nothing, so the classified material cannot be cleared
                ' here.
                SetReferencedRow(Ifc2x3AttributeNames.ClassifiedMaterial, value.Row)
            End Set
        End Property

    End Class
End Namespace
