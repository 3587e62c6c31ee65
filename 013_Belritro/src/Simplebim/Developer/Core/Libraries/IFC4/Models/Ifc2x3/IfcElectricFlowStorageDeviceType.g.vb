Imports System
Imports System.Runtime.CompilerServices

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Utils
Imports Belritro.Simplebim.Developer.Core.DataCube.Reader

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	Public Class IfcElectricFlowStorageDeviceType
		Inherits IfcFlowStorageDeviceType
		#Region "Attributes"
		Public Property PredefinedType() As String
			Get
				Return GetStringValue(930610)
			End Get
			Set
				SetStringValueIfChanged(930610, value)
			End Set
		End Property
		#End Region

		#Region "Constructors"
		Public Sub New(row As Row)
			MyBase.New(row)
		End Sub

		Public Sub New(model As Model)
			MyBase.New(True)
			Dim t As Table = model.Tables(930528)
			SetTable(t, False)
		End Sub
		#End Region
	End Class 
End Namespace
