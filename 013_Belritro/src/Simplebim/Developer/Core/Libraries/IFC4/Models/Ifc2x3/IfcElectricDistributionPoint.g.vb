Imports System
Imports System.Runtime.CompilerServices

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Utils
Imports Belritro.Simplebim.Developer.Core.DataCube.Reader

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	Public Class IfcElectricDistributionPoint
		Inherits IfcFlowController
		#Region "Attributes"
		Public Property DistributionPointFunction() As String
			Get
				Return GetStringValue(1261084)
			End Get
			Set
				SetStringValueIfChanged(1261084, value)
			End Set
		End Property
		 
		Public Property UserDefinedFunction() As String
			Get
				Return GetStringValue(1276368)
			End Get
			Set
				SetStringValueIfChanged(1276368, value)
			End Set
		End Property
		#End Region

		#Region "Constructors"
		Public Sub New(row As Row)
			MyBase.New(row)
		End Sub

		Public Sub New(model As Model)
			MyBase.New(True)
			Dim t As Table = model.Tables(585350)
			SetTable(t, False)
		End Sub
		#End Region
	End Class 
End Namespace
