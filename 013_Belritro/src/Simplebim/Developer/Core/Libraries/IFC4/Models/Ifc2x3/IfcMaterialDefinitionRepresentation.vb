Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <summary>
    ''' Assignment of a representation to a particular material.
    ''' </summary>
    ''' <sincever>1.3</sincever>
    Public Class IfcMaterialDefinitionRepresentation
        Inherits IfcProductRepresentation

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
            ' Starts table-less and attaches the IfcMaterialDefinitionRepresentation table,
            ' because there is no row yet for the row constructor.
            MyBase.New(True)
            Dim tbl = model.Tables(Ifc2x3TableNames.IfcMaterialDefinitionRepresentation)
            SetTable(tbl, False)
        End Sub

        ''' <summary>
        ''' Instance of a material defined for the representation of a specific item.
        ''' </summary>
        Public Property RepresentedMaterial As IfcMaterial
            Get
                ' Nothing when the reference is unset or wraps something other than an
                ' IfcMaterial.
                Dim obj = Factory.GetWrapper(GetReferencedRow(Ifc2x3AttributeNames.RepresentedMaterial))
                If obj IsNot Nothing AndAlso TypeOf obj Is IfcMaterial Then
                    Return DirectCast(obj, IfcMaterial)
                Else
                    Return Nothing
                End If
            End Get
            Set(value As IfcMaterial)
                ' The value must not be Nothing: value.Row would throw, so the link to the
                ' material cannot be removed through this setter.
                SetReferencedRow(Ifc2x3AttributeNames.RepresentedMaterial, value.Row)
            End Set
        End Property

    End Class
End Namespace
