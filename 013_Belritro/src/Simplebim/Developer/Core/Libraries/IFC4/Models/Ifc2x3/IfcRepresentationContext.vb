' Wraps a row as a representation context that holds two strings, an identifier and a type, read
' with GetStringValue and written with SetStringValueIfChanged. It can wrap an existing row or be
' bound to table 709 of a model, and the protected Boolean constructor lets subclasses skip both.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	Public Class IfcRepresentationContext
		Inherits Ifc2x3Base

		Public Sub New(row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
			MyBase.New(row)
		End Sub

		Protected Sub New(dummy As Boolean)
		End Sub

		Public Sub New(model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
			Dim table As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table = model.Tables(709)
			Me.SetTable(table, False)
		End Sub

		#Region "Atributos inversos"

		#End Region

		#Region "Atributos"
		Public Property ContextIdentifier() As String
			Get
				Return Me.GetStringValue(390)
			End Get
			Set(value As String)
				Me.SetStringValueIfChanged(390, value)
			End Set
		End Property

		Public Property ContextType() As String
			Get
				Return Me.GetStringValue(391)
			End Get
			Set(value As String)
				Me.SetStringValueIfChanged(391, value)
			End Set
		End Property

		#End Region

	End Class

End Namespace
