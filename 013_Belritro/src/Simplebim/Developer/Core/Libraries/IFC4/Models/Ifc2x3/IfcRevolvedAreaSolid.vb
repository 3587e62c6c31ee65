' Extends IfcSweptAreaSolid with an axis placement reference. An instance built from a model goes
' through the base's Boolean constructor and is bound to table 757.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	Public Class IfcRevolvedAreaSolid
		Inherits IfcSweptAreaSolid

		Public Sub New(row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
			MyBase.New(row)
		End Sub

		Public Sub New(model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
			MyBase.New(True)
			Dim table As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table = model.Tables(757)
			Me.SetTable(table, False)
		End Sub

		#Region "Atributos inversos"

		#End Region

		#Region "Atributos"
		Public Property Axis() As IfcAxis1Placement
			Get
				' Reads the referenced row through Factory and returns Nothing unless the wrapper
				' is an IfcAxis1Placement. The setter stores value.Row and throws when value is
				' Nothing.
				Dim wrapper As Ifc2x3Base = Me.Factory.GetWrapper(Me.GetReferencedRow(1248))
				If Not wrapper Is Nothing AndAlso TypeOf(wrapper) Is IfcAxis1Placement Then
					Return CType(wrapper, IfcAxis1Placement)
				Else
					Return Nothing
				End If
			End Get
			Set(value As IfcAxis1Placement)
				Me.SetReferencedRow(1248, value.Row)
			End Set
		End Property

		#End Region

	End Class

End Namespace
