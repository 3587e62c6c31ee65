Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

''' <summary>
''' L2
''' </summary>
Public Class IfcEnvironmentalImpactValue
Inherits IfcAppliedValue
Public Sub New(ByVal row As Row)
MyBase.New(row)
End Sub

''' <summary>
''' Creates a new entity bound to this model's IfcEnvironmentalImpactValue table.
''' </summary>
Public Sub New(ByVal model As Model)
MyBase.New(True)
SetTable(model.Tables("IfcEnvironmentalImpactValue"), False)
End Sub

''' <summary>
''' L0
''' Name of AttributeDeclaration: ImpactType
''' Datatype: String
''' </summary>
Public Property ImpactType As String
Get
' Each property reads and writes one named column, so the key strings must match the table's
' column names.
Return GetStringValue("ImpactType")
End Get
Set(ByVal value As String)
SetStringValueIfChanged("ImpactType", value)
End Set
End Property

''' <summary>
''' L0
''' Name of AttributeDeclaration: Category
''' Datatype: String
''' </summary>
Public Property Category As String
Get
Return GetStringValue("Category")
End Get
Set(ByVal value As String)
SetStringValueIfChanged("Category", value)
End Set
End Property

''' <summary>
''' L0
''' Name of AttributeDeclaration: UserDefinedCategory
''' Datatype: String
''' </summary>
Public Property UserDefinedCategory As String
Get
' Written under its own key; the setter does not change Category.
Return GetStringValue("UserDefinedCategory")
End Get
Set(ByVal value As String)
SetStringValueIfChanged("UserDefinedCategory", value)
End Set
End Property

End Class
End Namespace
