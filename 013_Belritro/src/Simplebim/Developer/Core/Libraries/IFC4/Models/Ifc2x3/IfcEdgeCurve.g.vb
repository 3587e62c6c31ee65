Imports System
Imports System.Runtime.CompilerServices

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Utils
Imports Belritro.Simplebim.Developer.Core.DataCube.Reader

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	Public Class IfcEdgeCurve
		Inherits IfcEdge
		#Region "Attributes"
		Public Property EdgeGeometry() As IfcCurve
			Get
				Return TryCast(Factory.GetWrapper(GetReferencedRow(930138)), IfcCurve)
			End Get
			Set
				SetReferencedRow(930138, value.Row)
			End Set
		End Property
		 
		Public Property SameSense() As Boolean?
			Get
				Return GetBooleanValue(930206)
			End Get
			Set
				SetBooleanValueIfChanged(930206, value)
			End Set
		End Property
		#End Region

		#Region "Constructors"
		Public Sub New(row As Row)
			MyBase.New(row)
		End Sub

		Public Sub New(model As Model)
			MyBase.New(True)
			Dim t As Table = model.Tables(930096)
			SetTable(t, False)
		End Sub
		#End Region
	End Class 
End Namespace
