' Wraps a material-properties row with nine nullable Double values for transmittance, emissivity
' and reflectance, each bound to its own fixed key. Getters go through GetDoubleValue and setters
' through SetDoubleValueIfChanged, so the values live behind the base helpers rather than in
' fields on this class. The model constructor attaches the instance to a table of the given model.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.ExtensionMethods

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	Public Class IfcOpticalMaterialProperties
		Inherits IfcMaterialProperties
		Public Sub New(row As Row)
			MyBase.New(row)
		End Sub

		Public Sub New(model As Model)
			MyBase.New(True)
			Dim table As Table = model.Tables(1252772)
			Me.SetTable(table, False)
		End Sub

		''' <summary>
		''' Double? allows Nothing, so callers can read or pass a missing value instead of a number.
		''' </summary>
		Public Property VisibleTransmittance As Double?
			Get
				Return Me.GetDoubleValue(1283196)
			End Get
			Set(value As Double?)
				Me.SetDoubleValueIfChanged(1283196, value)
			End Set
		End Property
		Public Property SolarTransmittance As Double?
			Get
				Return Me.GetDoubleValue(1283312)
			End Get
			Set(value As Double?)
				Me.SetDoubleValueIfChanged(1283312, value)
			End Set
		End Property
		Public Property ThermalIrTransmittance As Double?
			Get
				Return Me.GetDoubleValue(1283424)
			End Get
			Set(value As Double?)
				Me.SetDoubleValueIfChanged(1283424, value)
			End Set
		End Property
		''' <summary>
		''' Back and front values use separate keys, 1283544 here and 1283666 for the front. The
		''' getter and setter of each property must keep the same key, or a written value will not
		''' read back.
		''' </summary>
		Public Property ThermalIrEmissivityBack As Double?
			Get
				Return Me.GetDoubleValue(1283544)
			End Get
			Set(value As Double?)
				Me.SetDoubleValueIfChanged(1283544, value)
			End Set
		End Property
		Public Property ThermalIrEmissivityFront As Double?
			Get
				Return Me.GetDoubleValue(1283666)
			End Get
			Set(value As Double?)
				Me.SetDoubleValueIfChanged(1283666, value)
			End Set
		End Property
		Public Property VisibleReflectanceBack As Double?
			Get
				Return Me.GetDoubleValue(1283790)
			End Get
			Set(value As Double?)
				Me.SetDoubleValueIfChanged(1283790, value)
			End Set
		End Property
		Public Property VisibleReflectanceFront As Double?
			Get
				Return Me.GetDoubleValue(1283910)
			End Get
			Set(value As Double?)
				Me.SetDoubleValueIfChanged(1283910, value)
			End Set
		End Property
		Public Property SolarReflectanceFront As Double?
			Get
				Return Me.GetDoubleValue(1284032)
			End Get
			Set(value As Double?)
				Me.SetDoubleValueIfChanged(1284032, value)
			End Set
		End Property
		Public Property SolarReflectanceBack As Double?
			Get
				Return Me.GetDoubleValue(1284150)
			End Get
			Set(value As Double?)
				Me.SetDoubleValueIfChanged(1284150, value)
			End Set
		End Property

	End Class
End Namespace
