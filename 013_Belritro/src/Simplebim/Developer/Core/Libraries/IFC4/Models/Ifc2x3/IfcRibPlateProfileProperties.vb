' Extends IfcProfileProperties with one Direction string, read through GetStringValue and written
' through SetStringValueIfChanged. An instance built from a model goes through the base's Boolean
' constructor and is bound to table 136.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	Public Class IfcRibPlateProfileProperties
		Inherits IfcProfileProperties

		Public Sub New(row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
			MyBase.New(row)
		End Sub

		Public Sub New(model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
			MyBase.New(True)
			Dim table As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table = model.Tables(136)
			Me.SetTable(table, False)
		End Sub

		#Region "Atributos inversos"

		#End Region

		#Region "Atributos"
		Public Property Direction() As String
			Get
				Return Me.GetStringValue(1149)
			End Get
			Set(value As String)
				Me.SetStringValueIfChanged(1149, value)
			End Set
		End Property

		#End Region

	End Class

End Namespace
