' Wrapper for a conversion-based unit: a Name string plus a ConversionFactor reference resolved to
' an IfcMeasureWithUnit wrapper. It can be created directly and is also a base class, which is why
' a protected flag constructor sits beside the public ones.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcConversionBasedUnit
	Inherits IfcNamedUnit

#Region "Constructors"
	Public Sub New(row As Row)
		MyBase.New(row)
	End Sub

	Protected Sub New(dummy As Boolean)
		MyBase.New(dummy)
	End Sub

	Public Sub New(model As Model)
		MyBase.New(True)
		Dim table = model.Tables("IfcConversionBasedUnit")
		SetTable(table, False)
	End Sub
#End Region

#Region "Properties"
	Public Property Name As String
		Get
			Return GetStringValue("Name")
		End Get
		Set(value As String)
			SetStringValueIfChanged("Name", value)
		End Set
	End Property

	Public Property ConversionFactor As IfcMeasureWithUnit
		Get
			Dim wrapper = Factory.GetWrapper(GetReferencedRow("ConversionFactor"))
			If (Not wrapper Is Nothing AndAlso TypeOf wrapper Is IfcMeasureWithUnit) Then
				Return DirectCast(wrapper, IfcMeasureWithUnit)
			Else
				Return Nothing
			End If
		End Get
		Set(value As IfcMeasureWithUnit)
			' Only value.Row is stored, so value must not be Nothing.
			SetReferencedRow("ConversionFactor", value.Row)
		End Set
	End Property
#End Region

End Class

End Namespace
