Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <summary>
    ''' A layer of material of a given thickness. 
    ''' </summary>
    ''' <remarks>
    ''' The material layer can be used to define a single layer material usage (IfcMaterialLayerUsage) or as part of a composite multi-layer material usage (IfcMaterialLayerSetUsage).
    ''' </remarks>
    ''' <sincever>1.3</sincever>
    Public Class IfcMaterialLayer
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
            ' Unlike IfcLoop, this constructor does not call MyBase.New(True); the base class's
            ' parameterless constructor runs before the table is attached.
            Dim tbl = model.Tables(Ifc2x3TableNames.IfcMaterialLayer)
            SetTable(tbl, False)
        End Sub

        ''' <summary>
        ''' Material from which the layer consists.
        ''' </summary>
        Public Property Material As IfcMaterial
            Get
                ' Nothing when unset or not an IfcMaterial, so callers need a Nothing check before
                ' reading Material.Name.
                Dim obj = Factory.GetWrapper(GetReferencedRow(Ifc2x3AttributeNames.Material))
                If obj IsNot Nothing AndAlso TypeOf obj Is IfcMaterial Then
                    Return DirectCast(obj, IfcMaterial)
                Else
                    Return Nothing
                End If
            End Get
            Set(value As IfcMaterial)
                ' The value must not be Nothing; value.Row on Nothing throws
                ' NullReferenceException.
                SetReferencedRow(Ifc2x3AttributeNames.Material, value.Row)
            End Set
        End Property

    End Class

End Namespace
