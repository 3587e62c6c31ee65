' Property-set wrapper with EnergySequence and UserDefinedEnergySequence strings, each read and
' written under the column of the same name. Besides the public Row and Model constructors it
' keeps a protected dummy constructor, so a subclass can skip binding the "IfcEnergyProperties"
' table and bind its own.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

''' <summary>
''' L2
''' </summary>
Public Class IfcEnergyProperties
Inherits IfcPropertySetDefinition
Public Sub New(ByVal row As Row)
MyBase.New(row)
End Sub
 
Protected Sub New(dummy as Boolean)
    MyBase.New(dummy)
End Sub

''' <summary>
''' The table must exist in model.Tables under exactly this name.
''' </summary>
Public Sub New(ByVal model As Model)
MyBase.New(True)
SetTable(model.Tables("IfcEnergyProperties"), False)
End Sub

''' <summary>
''' L0
''' Name of AttributeDeclaration: EnergySequence
''' Datatype: String
''' </summary>
Public Property EnergySequence As String
Get
Return GetStringValue("EnergySequence")
End Get
Set(ByVal value As String)
SetStringValueIfChanged("EnergySequence", value)
End Set
End Property

''' <summary>
''' L0
''' Name of AttributeDeclaration: UserDefinedEnergySequence
''' Datatype: String
''' </summary>
Public Property UserDefinedEnergySequence As String
Get
Return GetStringValue("UserDefinedEnergySequence")
End Get
Set(ByVal value As String)
SetStringValueIfChanged("UserDefinedEnergySequence", value)
End Set
End Property

End Class
End Namespace
