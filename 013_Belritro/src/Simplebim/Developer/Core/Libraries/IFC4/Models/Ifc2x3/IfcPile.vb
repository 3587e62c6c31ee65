' Typed wrapper over a row of the IfcPile table that adds two string attributes, PredefinedType
' and ConstructionType, to those inherited from IfcBuildingElement. The model constructor binds a
' new instance to the IfcPile table of the given model.
Option Explicit On
Option Infer Off

Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

	Public Class IfcPile

		Inherits IfcBuildingElement
#Region "Constructors"
		Public Sub New(row As Row)
			MyBase.New(row)
		End Sub

		Public Sub New(model As Model)
			MyBase.New(True)


			Dim table As Table = model.Tables(IFC4.Models.IFC.IfcPile.TABELNAME)
			Me.SetTable(table, False)

		End Sub

#End Region

#Region "Properties"

		''' <summary>
		''' PredefinedType is held as a plain string, and this class does not check it against any
		''' list of allowed values.
		''' </summary>
		Public Property PredefinedType As String
			Get
				Return GetStringValue(IFC4.Models.IFC.IfcPile.PredefinedTypeAttributeName)
			End Get
			Set(value As String)
				SetStringValueIfChanged(IFC4.Models.IFC.IfcPile.PredefinedTypeAttributeName, value)
			End Set
		End Property

		Public Property ConstructionType As String
			Get
				Return GetStringValue(IFC4.Models.IFC.IfcPile.ConstructionTypeAttributeName)
			End Get
			Set(value As String)
				SetStringValueIfChanged(IFC4.Models.IFC.IfcPile.ConstructionTypeAttributeName, value)
			End Set
		End Property

#End Region
	End Class

End Namespace
