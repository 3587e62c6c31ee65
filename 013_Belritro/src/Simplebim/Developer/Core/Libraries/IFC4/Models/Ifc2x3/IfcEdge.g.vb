Imports System
Imports System.Runtime.CompilerServices

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Utils
Imports Belritro.Simplebim.Developer.Core.DataCube.Reader

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	Public Class IfcEdge
		Inherits IfcTopologicalRepresentationItem
		#Region "Attributes"
		Public Property EdgeStart() As IfcVertex
			Get
				Return TryCast(Factory.GetWrapper(GetReferencedRow(929996)), IfcVertex)
			End Get
			Set
				SetReferencedRow(929996, value.Row)
			End Set
		End Property
		 
		Public Property EdgeEnd() As IfcVertex
			Get
				Return TryCast(Factory.GetWrapper(GetReferencedRow(930048)), IfcVertex)
			End Get
			Set
				SetReferencedRow(930048, value.Row)
			End Set
		End Property
		#End Region

		#Region "Constructors"
		Public Sub New(row As Row)
			MyBase.New(row)
		End Sub

		Protected Sub New(dummy as Boolean)
			MyBase.New(dummy)
		End Sub

		Public Sub New(model As Model)
			MyBase.New(True)
			Dim t As Table = model.Tables(929964)
			SetTable(t, False)
		End Sub
		#End Region
	End Class 
End Namespace
