' Wraps a row as a relation from one IfcSystem to a list of IfcSpatialStructureElement objects.
' References are stored as rows and wrapped back through Factory on each read. An instance built
' from a model is bound to table 337.
Imports System.Collections.Generic
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	Public Class IfcRelServicesBuildings
		Inherits IfcRelConnects

		Public Sub New(row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
			MyBase.New(row)
		End Sub

		Public Sub New(model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
			MyBase.New(True)
			Dim table As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table = model.Tables(337)
			Me.SetTable(table, False)
		End Sub

		#Region "Atributos inversos"

		#End Region

		#Region "Atributos"
		Public Property RelatingSystem() As IfcSystem
			Get
				Dim wrapper As Ifc2x3Base = Me.Factory.GetWrapper(Me.GetReferencedRow(338))
				If Not wrapper Is Nothing AndAlso TypeOf(wrapper) Is IfcSystem Then
					Return CType(wrapper, IfcSystem)
				Else
					Return Nothing
				End If
			End Get
			Set(value As IfcSystem)
				Me.SetReferencedRow(338, value.Row)
			End Set
		End Property

		Public Property RelatedBuildings() As List(Of IfcSpatialStructureElement)
			Get
				' A new list is built on every read, so edits to the returned list are not stored;
				' assign a whole list through the setter instead. Rows with no wrapper, or whose
				' wrapper is another type, are dropped, so three rows with one of another type
				' give two items. A Nothing or empty row list gives an empty result, never
				' Nothing.
				Dim result As New List(Of IfcSpatialStructureElement)
				Dim rows As List(Of Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row) = Me.GetReferencedRowList(339)
				If Not rows Is Nothing AndAlso rows.Count > 0 Then
					For Each row As Row In rows
						Dim wrapper As Ifc2x3Base = Me.Factory.GetWrapper(row)
						If Not wrapper Is Nothing AndAlso TypeOf(wrapper) Is IfcSpatialStructureElement Then
							result.Add(CType(wrapper, IfcSpatialStructureElement))
						End If
					Next
				End If
				Return result
			End Get
			Set(value As List(Of IfcSpatialStructureElement))
				' The rows keep the list's order. A Nothing list or a Nothing item throws before
				' SetReferencedRowList runs.
				Dim rows As New List(Of Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
				For Each item As IfcSpatialStructureElement In value
					rows.Add(item.Row)
				Next
				Me.SetReferencedRowList(339, rows)
			End Set
		End Property

		#End Region

	End Class

End Namespace
