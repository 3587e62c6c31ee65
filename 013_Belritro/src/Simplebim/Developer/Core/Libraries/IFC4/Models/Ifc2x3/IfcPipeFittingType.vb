' Typed wrapper over a row of the IfcPipeFittingType table that adds one string attribute,
' PredefinedType, to IfcFlowFittingType; the model constructor binds a new instance to that table
' in the given model.
Option Explicit On
Option Infer Off

Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

	Public Class IfcPipeFittingType

		Inherits IfcFlowFittingType
#Region "Constructors"
		Public Sub New(row As Row)
			MyBase.New(row)
		End Sub

		Public Sub New(model As Model)
			MyBase.New(True)


			Dim table As Table = model.Tables(IFC4.Models.IFC.IfcPipeFittingType.TABELNAME)
			Me.SetTable(table, False)

		End Sub

#End Region

#Region "Properties"

		''' <summary>
		''' PredefinedType is stored as free text, and no check against an enumeration is made here.
		''' </summary>
		Public Property PredefinedType As String
			Get
				Return GetStringValue(IFC4.Models.IFC.IfcPipeFittingType.PredefinedTypeAttributeName)
			End Get
			Set(value As String)
				SetStringValueIfChanged(IFC4.Models.IFC.IfcPipeFittingType.PredefinedTypeAttributeName, value)
			End Set
		End Property

#End Region
	End Class

End Namespace
