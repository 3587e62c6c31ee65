' Wraps a row as a boundary relation between an IfcSpace and an IfcElement, with a connection
' geometry and two boundary-kind strings. Each reference getter wraps the stored row through
' Factory and returns Nothing when there is no wrapper or it is of another type. Each setter
' stores the value's Row under the same key its getter reads, so a changed key must change in
' both. An instance built from a model is bound to table 342.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	Public Class IfcRelSpaceBoundary
		Inherits IfcRelConnects

		Public Sub New(row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
			MyBase.New(row)
		End Sub

		Public Sub New(model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
			MyBase.New(True)
			Dim table As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table = model.Tables(342)
			Me.SetTable(table, False)
		End Sub

		#Region "Atributos inversos"

		#End Region

		#Region "Atributos"
		Public Property RelatingSpace() As IfcSpace
			Get
				Dim wrapper As Ifc2x3Base = Me.Factory.GetWrapper(Me.GetReferencedRow(343))
				If Not wrapper Is Nothing AndAlso TypeOf(wrapper) Is IfcSpace Then
					Return CType(wrapper, IfcSpace)
				Else
					Return Nothing
				End If
			End Get
			Set(value As IfcSpace)
				Me.SetReferencedRow(343, value.Row)
			End Set
		End Property

		Public Property RelatedBuildingElement() As IfcElement
			Get
				Dim wrapper As Ifc2x3Base = Me.Factory.GetWrapper(Me.GetReferencedRow(344))
				If Not wrapper Is Nothing AndAlso TypeOf(wrapper) Is IfcElement Then
					Return CType(wrapper, IfcElement)
				Else
					Return Nothing
				End If
			End Get
			Set(value As IfcElement)
				Me.SetReferencedRow(344, value.Row)
			End Set
		End Property

		Public Property ConnectionGeometry() As IfcConnectionGeometry
			Get
				Dim wrapper As Ifc2x3Base = Me.Factory.GetWrapper(Me.GetReferencedRow(345))
				' Returns Nothing both when no geometry is referenced and when the referenced row
				' wraps some other type, so callers cannot tell these two cases apart from this
				' value.
				If Not wrapper Is Nothing AndAlso TypeOf(wrapper) Is IfcConnectionGeometry Then
					Return CType(wrapper, IfcConnectionGeometry)
				Else
					Return Nothing
				End If
			End Get
			Set(value As IfcConnectionGeometry)
				' Assigning Nothing fails at value.Row, and nothing is written then.
				Me.SetReferencedRow(345, value.Row)
			End Set
		End Property

		Public Property PhysicalOrVirtualBoundary() As String
			Get
				Return Me.GetStringValue(346)
			End Get
			Set(value As String)
				Me.SetStringValueIfChanged(346, value)
			End Set
		End Property

		Public Property InternalOrExternalBoundary() As String
			Get
				Return Me.GetStringValue(347)
			End Get
			Set(value As String)
				Me.SetStringValueIfChanged(347, value)
			End Set
		End Property

		#End Region

	End Class

End Namespace
