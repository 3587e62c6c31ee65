Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

''' <summary>
''' L2
''' </summary>
Public Class IfcElementAssembly
Inherits IfcElement
Public Sub New(ByVal row As Row)
MyBase.New(row)
End Sub

''' <summary>
''' Creates a new entity: the base is built with the dummy flag first, then bound to this model's
''' IfcElementAssembly table.
''' </summary>
Public Sub New(ByVal model As Model)
MyBase.New(True)
SetTable(model.Tables("IfcElementAssembly"), False)
End Sub

''' <summary>
''' L0
''' Name of AttributeDeclaration: AssemblyPlace
''' Datatype: String
''' </summary>
Public Property AssemblyPlace As String
Get
Return GetStringValue("AssemblyPlace")
End Get
Set(ByVal value As String)
SetStringValueIfChanged("AssemblyPlace", value)
End Set
End Property

''' <summary>
''' L0
''' Name of AttributeDeclaration: PredefinedType
''' Datatype: String
''' </summary>
Public Property PredefinedType As String
Get
' Stored and returned as plain text; this wrapper does no enumeration check.
Return GetStringValue("PredefinedType")
End Get
Set(ByVal value As String)
SetStringValueIfChanged("PredefinedType", value)
End Set
End Property

End Class
End Namespace
