Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <summary>
    ''' A set of material layers of given thickness forming a composite material.
    ''' </summary>
    ''' <remarks>
    ''' Examples are walls or roofs of constant thickness. The material composition direction is 
    ''' the direction in which the material layers is stacked (according to LayerSetDirection and 
    ''' DirectionSense attributes in IfcMaterialLayerSetUsage). This direction is actually 
    ''' perpendicular to the material layer orientation.
    ''' </remarks>
    ''' <sincever>1.3</sincever>
    Public Class IfcMaterialLayerSet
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
            Dim tbl = model.Tables(Ifc2x3TableNames.IfcMaterialLayerSet)
            SetTable(tbl, False)
        End Sub

        ''' <summary>
        ''' List of material layers which have to be stacked in a specific order (see material composition direction).
        ''' </summary>
        Public Property MaterialLayers() As List(Of IfcMaterialLayer)
            Get
                ' Built anew on each read, so changes to the returned list are not written back.
                ' To reorder or add layers, change a copy and assign it.
                Dim lst As New List(Of IfcMaterialLayer)
                ' Layer order is the stacking order, so the result keeps the stored row order.
                Dim rows = GetReferencedRowList(Ifc2x3AttributeNames.MaterialLayers)
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    For Each rowItem In rows
                        Dim obj = Factory.GetWrapper(rowItem)
                        ' Rows that are not IfcMaterialLayer are dropped, which shifts positions
                        ' against the stored list; e.g. three stored rows with one foreign row
                        ' read back as two layers.
                        If obj IsNot Nothing AndAlso TypeOf obj Is IfcMaterialLayer Then
                            lst.Add(DirectCast(obj, IfcMaterialLayer))
                        End If
                    Next
                End If
                Return lst
            End Get
            Set(value As List(Of IfcMaterialLayer))
                Dim rows As New List(Of Simplebim.Developer.Core.DataCube.DataModel.Row)
                ' The value must not be Nothing and no entry may be Nothing. Rows are passed in
                ' list order, which is the stacking order; duplicates are passed on as repeated
                ' rows.
                For Each obj In value
                    rows.Add(obj.Row)
                Next
                SetReferencedRowList(Ifc2x3AttributeNames.MaterialLayers, rows)
            End Set
        End Property
        ''' <summary>
        ''' Plain string attribute; read and written as stored.
        ''' </summary>
        Public Property LayerSetName As String
            Get
                Return GetStringValue(Ifc2x3AttributeNames.LayerSetName)
            End Get
            Set(value As String)
                SetStringValueIfChanged(Ifc2x3AttributeNames.LayerSetName, value)
            End Set
        End Property

    End Class

End Namespace
