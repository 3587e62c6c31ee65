' Typed wrapper for a connection point eccentricity row; it adds nothing to
' IfcConnectionPointGeometry and only supplies constructors for an existing row or for a new one
' in the model's eccentricity table.
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC.Core
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	''' <summary>
	''' Normatív definíció: https://standards.buildingsmart.org/IFC/DEV/IFC4/ADD2/HTML/link/ifcconnectionpointeccentricity.htm
	''' </summary>
	Public Class IfcConnectionPointEccentricity
		Inherits IfcConnectionPointGeometry
		Public Sub New(ByVal row As DataCube.DataModel.Row)
			MyBase.New(row)
		End Sub
		Public Sub New(ByVal model As DataCube.DataModel.Model)
			MyBase.New(True)
			SetTable(model.Tables(TableNames.IFCCONNECTIONPOINTECCENTRICITY), False)
		End Sub

	End Class
End Namespace
