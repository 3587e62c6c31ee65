' Typed wrapper over a row of the IfcPermit table that adds one string attribute, PermitID, to
' what IfcControl provides; the model constructor finds the table by name in the given model.
Option Explicit On
Option Infer Off

Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

	Public Class IfcPermit

		Inherits IfcControl
#Region "Constructors"
		Public Sub New(row As Row)
			MyBase.New(row)
		End Sub

		Public Sub New(model As Model)
			MyBase.New(True)


			Dim table As Table = model.Tables(IFC4.Models.IFC.IfcPermit.TABELNAME)
			Me.SetTable(table, False)

		End Sub

#End Region

#Region "Properties"

		''' <summary>
		''' PermitID is read and written as plain text through the base string accessors, and no
		''' format is checked here.
		''' </summary>
		Public Property PermitID As String
			Get
				Return GetStringValue(IFC4.Models.IFC.IfcPermit.PermitIDAttributeName)
			End Get
			Set(value As String)
				SetStringValueIfChanged(IFC4.Models.IFC.IfcPermit.PermitIDAttributeName, value)
			End Set
		End Property

#End Region
	End Class

End Namespace
