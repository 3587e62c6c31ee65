Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcStructuralPlanarAction
	Inherits IfcStructuralAction

#Region "Constructors"

	''' <summary>
	'''     Creates a new instance of the IfcStructuralPlanarAction class.
	''' </summary>
	''' <param name="row">Datacube row associated with the newly created instance.</param>
	Public Sub New(row As Row)
		MyBase.New(row)
	End Sub

	''' <summary>
	''' This lets a derived class chain here without the IfcStructuralPlanarAction table lookup that
	''' the model constructor does.
	''' </summary>
	Protected Sub New(dummy As Boolean)
		MyBase.New(dummy)
	End Sub

	''' <summary>
	'''     Creates a new instance of the IfcStructuralPlanarAction class.
	''' </summary>
	''' <param name="model">Datacube model to which the newly created instance of the IfcStructuralPlanarAction class belongs.</param>
	Public Sub New(model As Model)
		' The base constructor completes before the table below is bound. Only this path looks up
		' the table by name.
		MyBase.New(True)

		Dim tmpTable As Table = model.Tables.Item("IfcStructuralPlanarAction")
		SetTable(tmpTable, False)
	End Sub

#End Region

	''' <summary>
	''' Stored as a plain string. Nothing here restricts which values are accepted.
	''' </summary>
	Public Property ProjectedOrTrue As String
		Get
			Return GetStringValue("")
		End Get
		Set(value As String)
			SetStringValueIfChanged("", value)
		End Set
	End Property

End Class
End Namespace
