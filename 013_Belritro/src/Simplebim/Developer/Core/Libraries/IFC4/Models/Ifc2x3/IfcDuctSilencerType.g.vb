Imports System
Imports System.Runtime.CompilerServices

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Utils
Imports Belritro.Simplebim.Developer.Core.DataCube.Reader

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	Public Class IfcDuctSilencerType
		Inherits IfcFlowTreatmentDeviceType
		#Region "Attributes"
		Public Property PredefinedType() As String
			Get
				Return GetStringValue(929878)
			End Get
			Set
				SetStringValueIfChanged(929878, value)
			End Set
		End Property
		#End Region

		#Region "Constructors"
		Public Sub New(row As Row)
			MyBase.New(row)
		End Sub

		Public Sub New(model As Model)
			MyBase.New(True)
			Dim t As Table = model.Tables(929822)
			SetTable(t, False)
		End Sub
		#End Region
	End Class 
End Namespace
