' Wraps a row as a representation: a context reference, identifier and type strings, and an
' ordered list of representation items. Unlike the relation classes, it derives directly from
' Ifc2x3Base and offers a protected Boolean constructor so subclasses can skip the Row
' constructor. An instance built from a model is bound to table 675.
Imports System.Collections.Generic
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	Public Class IfcRepresentation
		Inherits Ifc2x3Base

		Public Sub New(row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
			MyBase.New(row)
		End Sub

		''' <summary>
		''' The body is empty, so apart from the implicit parameterless base call it sets nothing
		''' and leaves the subclass to assign a table.
		''' </summary>
		Protected Sub New(dummy As Boolean)
		End Sub

		Public Sub New(model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
			' No MyBase call is written, so the parameterless Ifc2x3Base constructor runs before
			' the table is set.
			Dim table As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table = model.Tables(675)
			Me.SetTable(table, False)
		End Sub

		#Region "Atributos inversos"

		#End Region

		#Region "Atributos"
		Public Property ContextOfItems() As IfcRepresentationContext
			Get
				Dim wrapper As Ifc2x3Base = Me.Factory.GetWrapper(Me.GetReferencedRow(1020))
				If Not wrapper Is Nothing AndAlso TypeOf(wrapper) Is IfcRepresentationContext Then
					Return CType(wrapper, IfcRepresentationContext)
				Else
					Return Nothing
				End If
			End Get
			Set(value As IfcRepresentationContext)
				Me.SetReferencedRow(1020, value.Row)
			End Set
		End Property

		Public Property RepresentationIdentifier() As String
			Get
				Return Me.GetStringValue(682)
			End Get
			Set(value As String)
				Me.SetStringValueIfChanged(682, value)
			End Set
		End Property

		Public Property RepresentationType() As String
			Get
				Return Me.GetStringValue(683)
			End Get
			Set(value As String)
				Me.SetStringValueIfChanged(683, value)
			End Set
		End Property

		Public Property Items() As List(Of IfcRepresentationItem)
			Get
				' Each read builds a new list that holds only rows whose wrapper is an
				' IfcRepresentationItem. The order follows the stored rows, and an absent or empty
				' row list gives an empty result.
				Dim result As New List(Of IfcRepresentationItem)
				Dim rows As List(Of Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row) = Me.GetReferencedRowList(684)
				If Not rows Is Nothing AndAlso rows.Count > 0 Then
					For Each row As Row In rows
						Dim wrapper As Ifc2x3Base = Me.Factory.GetWrapper(row)
						If Not wrapper Is Nothing AndAlso TypeOf(wrapper) Is IfcRepresentationItem Then
							result.Add(CType(wrapper, IfcRepresentationItem))
						End If
					Next
				End If
				Return result
			End Get
			Set(value As List(Of IfcRepresentationItem))
				Dim rows As New List(Of Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
				For Each item As IfcRepresentationItem In value
					rows.Add(item.Row)
				Next
				Me.SetReferencedRowList(684, rows)
			End Set
		End Property

		#End Region

	End Class

End Namespace
