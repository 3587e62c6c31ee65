' Adds two nullable plastic shape factors to the profile properties and reaches the dummy base
' chain through the parent's protected constructor before it binds its own table.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcStructuralSteelProfileProperties

	Inherits IfcStructuralProfileProperties


	Sub New(row As DataCube.DataModel.Row)
		MyBase.New(row)
	End Sub


	Sub New(model As DataCube.DataModel.Model)
		MyBase.New(dummy:=True)
		Dim tb As DataCube.DataModel.Table = model.Tables(Constants.STRUCTURALSTEELPROFILEPROPERTIES)
		SetTable(tb, False)
	End Sub

	''' <summary>
	''' The Y and Z factors are stored under separate constant keys, so setting one leaves the other
	''' as it was.
	''' </summary>
	Public Property PlasticShapeFactorY() As Double?
		Get
			Return GetDoubleValue(Constants.PLASTICSHAPEFACTORY)
		End Get
		Set(value As Double?)
			SetDoubleValueIfChanged(Constants.PLASTICSHAPEFACTORY, value)
		End Set
	End Property

	Public Property PlasticShapeFactorZ() As Double?
		Get
			Return GetDoubleValue(Constants.PLASTICSHAPEFACTORZ)
		End Get
		Set(value As Double?)
			SetDoubleValueIfChanged(Constants.PLASTICSHAPEFACTORZ, value)
		End Set
	End Property
End Class
End Namespace
