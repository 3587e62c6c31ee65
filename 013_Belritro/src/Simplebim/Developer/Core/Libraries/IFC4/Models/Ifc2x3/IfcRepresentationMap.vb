' Wraps a row as a map that pairs a mapping origin with an IfcRepresentation, both stored as row
' references and wrapped back through Factory. An instance built from a model is bound to table
' 477.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	Public Class IfcRepresentationMap
		Inherits Ifc2x3Base

		Public Sub New(row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
			MyBase.New(row)
		End Sub

		Public Sub New(model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
			Dim table As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table = model.Tables(477)
			Me.SetTable(table, False)
		End Sub

		#Region "Atributos inversos"

		#End Region

		#Region "Atributos"
		Public Property MappingOrigin() As Ifc2x3Base
			Get
				' Unlike the typed references, this returns whatever wrapper Factory yields for
				' the row, of any Ifc2x3Base subtype, with no type filter.
				Return Me.Factory.GetWrapper(Me.GetReferencedRow(478))
			End Get
			Set(value As Ifc2x3Base)
				Me.SetReferencedRow(478, value.Row)
			End Set
		End Property

		Public Property MappedRepresentation() As IfcRepresentation
			Get
				Dim wrapper As Ifc2x3Base = Me.Factory.GetWrapper(Me.GetReferencedRow(479))
				If Not wrapper Is Nothing AndAlso TypeOf(wrapper) Is IfcRepresentation Then
					Return CType(wrapper, IfcRepresentation)
				Else
					Return Nothing
				End If
			End Get
			Set(value As IfcRepresentation)
				Me.SetReferencedRow(479, value.Row)
			End Set
		End Property

		#End Region

	End Class

End Namespace
