Imports System
Imports System.Collections.Generic
Imports System.Runtime.CompilerServices

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Utils
Imports Belritro.Simplebim.Developer.Core.DataCube.Reader

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	Public Class IfcEdgeLoop
		Inherits IfcLoop
		#Region "Attributes"
		Public Property EdgeList() As List(Of IfcOrientedEdge)
			Get
				Dim resList As New List(Of IfcOrientedEdge)()
				Dim rowList As List(Of Row) = GetReferencedRowList(930308)
				If rowList IsNot Nothing AndAlso rowList.Count > 0 Then
					For Each row As Row In rowList
						Dim wrapper as Ifc2x3Base = Factory.GetWrapper(row)
						If (wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcOrientedEdge) Then
							resList.Add(CType(wrapper, IfcOrientedEdge))
						End If
					Next
				End If
				Return resList
			End Get
			Set
				Dim rowList As New List(Of Row)()
				For Each item As IfcOrientedEdge In value
					rowList.Add(item.Row)
				Next
				SetReferencedRowList(930308, rowList)
			End Set
		End Property
		 
		#End Region

		#Region "Constructors"
		Public Sub New(row As Row)
			MyBase.New(row)
		End Sub

		Public Sub New(model As Model)
			MyBase.New(True)
			Dim t As Table = model.Tables(930268)
			SetTable(t, False)
		End Sub
		#End Region
	End Class 
End Namespace
