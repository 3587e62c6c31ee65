Imports System
Imports System.Runtime.CompilerServices

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Utils
Imports Belritro.Simplebim.Developer.Core.DataCube.Reader

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	Public Class IfcElectricalBaseProperties
		Inherits IfcEnergyProperties
		#Region "Attributes"
		Public Property ElectricCurrentType() As String
			Get
				Return GetStringValue(1261494)
			End Get
			Set
				SetStringValueIfChanged(1261494, value)
			End Set
		End Property
		 
		Public Property InputVoltage() As Double?
			Get
				Return GetDoubleValue(1275854)
			End Get
			Set
				SetDoubleValueIfChanged(1275854, value)
			End Set
		End Property
		 
		Public Property InputFrequency() As Double?
			Get
				Return GetDoubleValue(1275952)
			End Get
			Set
				SetDoubleValueIfChanged(1275952, value)
			End Set
		End Property
		 
		Public Property FullLoadCurrent() As Double?
			Get
				Return GetDoubleValue(1276054)
			End Get
			Set
				SetDoubleValueIfChanged(1276054, value)
			End Set
		End Property
		 
		Public Property MinimumCircuitCurrent() As Double?
			Get
				Return GetDoubleValue(1276158)
			End Get
			Set
				SetDoubleValueIfChanged(1276158, value)
			End Set
		End Property
		 
		Public Property InputPhase() As Integer?
			Get
				Return GetIntegerValue(1276274)
			End Get
			Set
				SetIntegerValueIfChanged(1276274, value)
			End Set
		End Property
		#End Region

		#Region "Constructors"
		Public Sub New(row As Row)
			MyBase.New(row)
		End Sub

		Public Sub New(model As Model)
			MyBase.New(True)
			Dim t As Table = model.Tables(1251356)
			SetTable(t, False)
		End Sub
		#End Region
	End Class 
End Namespace
