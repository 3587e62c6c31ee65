' Abstract type-side wrapper under IfcTypeProduct that adds an ElementType string stored under the
' column "ElementType" and forwards both constructors unchanged.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

''' <summary>
''' L2
''' </summary>
Public MustInherit Class IfcElementType
Inherits IfcTypeProduct
Protected Sub New(ByVal row As Row)
MyBase.New(row)
End Sub

''' <summary>
''' Concrete subclasses pass True here and then bind their own model table.
''' </summary>
Protected Sub New(dummy As Boolean)
     MyBase.New(dummy)
End Sub

''' <summary>
''' L0
''' Name of AttributeDeclaration: ElementType
''' Datatype: String
''' </summary>
Public Property ElementType As String
Get
Return GetStringValue("ElementType")
End Get
Set(ByVal value As String)
SetStringValueIfChanged("ElementType", value)
End Set
End Property

End Class
End Namespace
