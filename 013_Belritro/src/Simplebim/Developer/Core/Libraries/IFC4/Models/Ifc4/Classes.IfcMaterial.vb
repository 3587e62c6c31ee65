' Wraps a row as an IFC4 material with three string attributes, Name, Description and Category,
' each read and written through the base class by attribute name. The model constructor attaches
' the new wrapper to the IfcMaterials table. Other classes in this document reach materials
' through row references that resolve to this type.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcMaterial
        Inherits IfcMaterialDefinition

#Region " Constructors "
        Public Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
            MyBase.New(True)
            Me.SetTable(model.Tables("IfcMaterials"), False)
        End Sub
#End Region


#Region " Attributes "
        Public Property Name() As String
            Get
                Return Me.GetStringValue("Name")
            End Get
            Set(ByVal value As String)
                ' No validation or trimming happens here, and the value, Nothing included, is
                ' handed to the base setter unchanged.
                Me.SetStringValueIfChanged("Name", value)
            End Set
        End Property

        Public Property Description() As String
            Get
                Return Me.GetStringValue("Description")
            End Get
            Set(ByVal value As String)
                Me.SetStringValueIfChanged("Description", value)
            End Set
        End Property

        Public Property Category() As String
            Get
                Return Me.GetStringValue("Category")
            End Get
            Set(ByVal value As String)
                Me.SetStringValueIfChanged("Category", value)
            End Set
        End Property

#End Region


    End Class
End Namespace
