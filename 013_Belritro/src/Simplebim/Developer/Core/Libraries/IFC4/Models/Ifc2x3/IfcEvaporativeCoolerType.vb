' Concrete type wrapper that adds a PredefinedType string stored under the column of that name. It
' wraps an existing Row or, given a Model, binds the "IfcEvaporativeCoolerType" table after the
' dummy base constructor.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

''' <summary>
''' L2
''' </summary>
Public Class IfcEvaporativeCoolerType
Inherits IfcEnergyConversionDeviceType
Public Sub New(ByVal row As Row)
MyBase.New(row)
End Sub

''' <summary>
''' The table is bound only after the dummy base constructor, because no row exists yet.
''' </summary>
Public Sub New(ByVal model As Model)
MyBase.New(True)
SetTable(model.Tables("IfcEvaporativeCoolerType"), False)
End Sub

''' <summary>
''' L0
''' Name of AttributeDeclaration: PredefinedType
''' Datatype: String
''' </summary>
Public Property PredefinedType As String
Get
Return GetStringValue("PredefinedType")
End Get
Set(ByVal value As String)
SetStringValueIfChanged("PredefinedType", value)
End Set
End Property

End Class
End Namespace
