' Wraps a row as an IFC4 material constituent with string Name, Description and Category, a
' numeric Fraction, and a reference to the IfcMaterial it is made of. Scalar values go straight to
' the row by attribute name. Material is resolved through Factory.GetWrapper on read and stored as
' the material's Row on write. A wrapper built from a model is attached to the
' IfcMaterialConstituents table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcMaterialConstituent
        Inherits IfcMaterialDefinition

#Region " Constructors "
        Public Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
            MyBase.New(True)
            Me.SetTable(model.Tables("IfcMaterialConstituents"), False)
        End Sub
#End Region


#Region " Attributes "
        Public Property Name() As String
            Get
                Return Me.GetStringValue("Name")
            End Get
            Set(ByVal value As String)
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

        Public Property Material() As IfcMaterial
            Get
                Dim result As IfcMaterial
                Dim instance As Ifc4Base = Factory.GetWrapper(Me.GetReferencedRow("Material"))
                ' Returns Nothing when no material is referenced or when the referenced row does
                ' not wrap to an IfcMaterial.
                If instance IsNot Nothing AndAlso TypeOf instance Is IfcMaterial Then
                    result = CType(instance, IfcMaterial)
                Else
                    result = Nothing
                End If
                Return result
            End Get
            Set(ByVal value As IfcMaterial)
                ' Assigning Nothing throws, since value.Row is read before the base setter is
                ' called.
                Me.SetReferencedRow("Material", value.Row)
            End Set
        End Property

        Public Property Fraction() As Double?
            Get
                ' No range is enforced here on read or write, so the value passes to and from the
                ' row unchanged.
                Return Me.GetDoubleValue("Fraction")
            End Get
            Set(ByVal value As Double?)
                Me.SetDoubleValueIfChanged("Fraction", value)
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
