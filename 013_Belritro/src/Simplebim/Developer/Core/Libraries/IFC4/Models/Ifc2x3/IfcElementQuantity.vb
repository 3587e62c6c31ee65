' Concrete wrapper that maps the "Quantities" reference column to and from a list of
' IfcPhysicalQuantity wrappers and also carries a MethodOfMeasurement string. An instance either
' wraps an existing Row or, given a Model, takes that model's "IfcElementQuantity" table after the
' dummy base constructor runs.
Imports System.Collections.Generic
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

''' <summary>
''' L2
''' </summary>
Public Class IfcElementQuantity
Inherits IfcPropertySetDefinition
Public Sub New(ByVal row As Row)
MyBase.New(row)
End Sub

Public Sub New(ByVal model As Model)
MyBase.New(True)
SetTable(model.Tables("IfcElementQuantity"), False)
End Sub

''' <summary>
''' L0
''' Name of AttributeDeclaration: MethodOfMeasurement
''' Datatype: String
''' </summary>
Public Property MethodOfMeasurement As String
Get
Return GetStringValue("MethodOfMeasurement")
End Get
Set(ByVal value As String)
SetStringValueIfChanged("MethodOfMeasurement", value)
End Set
End Property

''' <summary>
''' L0
''' Name of AttributeDeclaration: Quantities
''' Datatype: SET [1:?] OF IfcPhysicalQuantity; 
''' </summary>
Public Property Quantities As List(Of IfcPhysicalQuantity)
Get
' The getter builds a fresh list on each call, so changes to it reach the model only when the list
' is assigned back.
Dim result As New List(Of IfcPhysicalQuantity)
Dim rowList As List(Of Row) = Me.GetReferencedRowList("Quantities")
' A Nothing or empty reference list gives an empty result, not Nothing.
If Not rowList Is Nothing AndAlso rowList.Count > 0 Then
For Each row As Row In rowList
Dim w As Ifc2x3Base = Factory.GetWrapper(row)
' Rows that have no wrapper or wrap another type are skipped, so three rows with one foreign type
' give two items.
If Not w Is Nothing AndAlso TypeOf(w) Is IfcPhysicalQuantity Then
result.Add(TryCast(w, IfcPhysicalQuantity))
End If
Next
End If
Return result
End Get
Set(ByVal value As List(Of IfcPhysicalQuantity))
Dim rowList As New List(Of Row)
' The list order is kept, and a Nothing list or element throws here before anything is written.
For Each wrapper As IfcPhysicalQuantity In value
rowList.Add(wrapper.Row)
Next
Me.SetReferencedRowList("Quantities", rowList)
End Set
End Property

End Class
End Namespace
