' Wraps a row as a product representation tied to one material, adding a single
' RepresentedMaterial reference to what IfcProductRepresentation provides. The getter resolves
' that reference to an IfcMaterial or returns Nothing, and the setter stores the material's Row.
' The model constructor attaches the IfcMaterialDefinitionRepresentations table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcMaterialDefinitionRepresentation
        Inherits IfcProductRepresentation

#Region " Constructors "
        Public Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
            MyBase.New(True)
            Me.SetTable(model.Tables("IfcMaterialDefinitionRepresentations"), False)
        End Sub
#End Region


#Region " Attributes "
        Public Property RepresentedMaterial() As IfcMaterial
            Get
                Dim result As IfcMaterial
                Dim instance As Ifc4Base = Factory.GetWrapper(Me.GetReferencedRow("RepresentedMaterial"))
                If instance IsNot Nothing AndAlso TypeOf instance Is IfcMaterial Then
                    result = CType(instance, IfcMaterial)
                Else
                    result = Nothing
                End If
                Return result
            End Get
            Set(ByVal value As IfcMaterial)
                ' Assigning Nothing throws, because value.Row is read before the base setter is
                ' called.
                Me.SetReferencedRow("RepresentedMaterial", value.Row)
            End Set
        End Property

#End Region


    End Class
End Namespace
