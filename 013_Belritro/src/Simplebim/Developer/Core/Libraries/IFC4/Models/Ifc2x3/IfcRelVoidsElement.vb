' Wraps a row as a relation from an IfcElement to the IfcFeatureElementSubtraction that voids it.
' Each side is stored as a referenced row and read back through Factory with a type check. An
' instance built from a model starts from the base's row-less constructor and is bound to table
' 349.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	Public Class IfcRelVoidsElement
		Inherits IfcRelConnects

		Public Sub New(row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
			MyBase.New(row)
		End Sub

		Public Sub New(model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
			MyBase.New(True)
			Dim table As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table = model.Tables(349)
			Me.SetTable(table, False)
		End Sub

		#Region "Atributos inversos"

		#End Region

		#Region "Atributos"
		Public Property RelatingBuildingElement() As IfcElement
			Get
				Dim wrapper As Ifc2x3Base = Me.Factory.GetWrapper(Me.GetReferencedRow(350))
				If Not wrapper Is Nothing AndAlso TypeOf(wrapper) Is IfcElement Then
					Return CType(wrapper, IfcElement)
				Else
					Return Nothing
				End If
			End Get
			Set(value As IfcElement)
				Me.SetReferencedRow(350, value.Row)
			End Set
		End Property

		Public Property RelatedOpeningElement() As IfcFeatureElementSubtraction
			Get
				Dim wrapper As Ifc2x3Base = Me.Factory.GetWrapper(Me.GetReferencedRow(351))
				' A row wrapped as any type other than IfcFeatureElementSubtraction reads as
				' Nothing, the same as an empty reference.
				If Not wrapper Is Nothing AndAlso TypeOf(wrapper) Is IfcFeatureElementSubtraction Then
					Return CType(wrapper, IfcFeatureElementSubtraction)
				Else
					Return Nothing
				End If
			End Get
			Set(value As IfcFeatureElementSubtraction)
				' value must not be Nothing, because its Row is read unconditionally.
				Me.SetReferencedRow(351, value.Row)
			End Set
		End Property

		#End Region

	End Class

End Namespace
