' Wraps a row as structural profile properties, with nine nullable numeric section attributes.
' Each attribute reads through GetDoubleValue and writes through SetDoubleValueIfChanged under its
' own constant key. The Double? type lets any of them read back as Nothing and accept Nothing on
' write. Construction follows the shared pattern of wrapping an existing row or binding a new
' instance to its table.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcStructuralProfileProperties

	Inherits IfcGeneralProfileProperties


	Sub New(row As DataCube.DataModel.Row)
		MyBase.New(row)
	End Sub

	''' <summary>
	''' Protected so subclasses can reach the dummy base chain; the steel profile subclass calls it
	''' before binding its own table.
	''' </summary>
	Protected Sub New(dummy As Boolean)
		MyBase.New(dummy)
	End Sub


	Sub New(model As DataCube.DataModel.Model)
		MyBase.New(dummy:=True)
		Dim tb As DataCube.DataModel.Table = model.Tables(Constants.STRUCTURALPROFILEPROPERTIES)
		SetTable(tb, False)
	End Sub

	''' <summary>
	''' The getter and setter share one constant key; if the two drift apart, a value that is
	''' written is no longer the one that is read.
	''' </summary>
	Public Property TorsionalConstantX() As Double?
		Get
			Return GetDoubleValue(Constants.TORSIONALCONSTANTX)
		End Get
		Set(value As Double?)
			SetDoubleValueIfChanged(Constants.TORSIONALCONSTANTX, value)
		End Set
	End Property

	Public Property MomentOfInertiaYZ() As Double?
		Get
			Return GetDoubleValue(Constants.MOMENTOFINERTIAYZ)
		End Get
		Set(value As Double?)
			SetDoubleValueIfChanged(Constants.MOMENTOFINERTIAYZ, value)
		End Set
	End Property

	Public Property MomentOfInertiaY() As Double?
		Get
			Return GetDoubleValue(Constants.MOMENTOFINERTIAY)
		End Get
		Set(value As Double?)
			SetDoubleValueIfChanged(Constants.MOMENTOFINERTIAY, value)
		End Set
	End Property

	Public Property MomentOfInertiaZ() As Double?
		Get
			Return GetDoubleValue(Constants.MOMENTOFINERTIAZ)
		End Get
		Set(value As Double?)
			SetDoubleValueIfChanged(Constants.MOMENTOFINERTIAZ, value)
		End Set
	End Property

	Public Property WarpingConstant() As Double?
		Get
			Return GetDoubleValue(Constants.WARPINGCONSTANT)
		End Get
		Set(value As Double?)
			SetDoubleValueIfChanged(Constants.WARPINGCONSTANT, value)
		End Set
	End Property

	Public Property MaximumSectionModulusY() As Double?
		Get
			Return GetDoubleValue(Constants.MAXIMUMSECTIONMODULUSY)
		End Get
		Set(value As Double?)
			SetDoubleValueIfChanged(Constants.MAXIMUMSECTIONMODULUSY, value)
		End Set
	End Property

	Public Property MinimumSectionModulusY() As Double?
		Get
			Return GetDoubleValue(Constants.MINIMUMSECTIONMODULUSY)
		End Get
		Set(value As Double?)
			SetDoubleValueIfChanged(Constants.MINIMUMSECTIONMODULUSY, value)
		End Set
	End Property

	Public Property MaximumSectionModulusZ() As Double?
		Get
			Return GetDoubleValue(Constants.MAXIMUMSECTIONMODULUSZ)
		End Get
		Set(value As Double?)
			SetDoubleValueIfChanged(Constants.MAXIMUMSECTIONMODULUSZ, value)
		End Set
	End Property

	Public Property MinimumSectionModulusZ() As Double?
		Get
			Return GetDoubleValue(Constants.MINIMUMSECTIONMODULUSZ)
		End Get
		Set(value As Double?)
			SetDoubleValueIfChanged(Constants.MINIMUMSECTIONMODULUSZ, value)
		End Set
	End Property

	''' <summary>
	''' This value is stored under its own key, separate from TorsionalConstantX, and neither value
	''' is derived from the other.
	''' </summary>
	Public Property TorsionalSectionModulus() As Double?
		Get
			Return GetDoubleValue(Constants.TORSIONALSECTIONMODULUS)
		End Get
		Set(value As Double?)
			SetDoubleValueIfChanged(Constants.TORSIONALSECTIONMODULUS, value)
		End Set
	End Property
End Class
End Namespace
