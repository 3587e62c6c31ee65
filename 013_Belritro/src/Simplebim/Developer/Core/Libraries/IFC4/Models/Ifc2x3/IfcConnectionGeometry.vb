' Abstract root of the connection geometry wrappers, with only the constructors that its
' subclasses chain to.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	''' <summary>
	''' Normatív definíció: https://standards.buildingsmart.org/IFC/DEV/IFC4/ADD2/HTML/link/ifcconnectiongeometry.htm
	''' </summary>
	Public MustInherit Class IfcConnectionGeometry
		Inherits Ifc2x3Base
		Protected Sub New(ByVal row As DataCube.DataModel.Row)
			MyBase.New(row)
		End Sub
		''' <summary>
		''' The flag is not passed on, and the base's parameterless constructor runs implicitly.
		''' </summary>
		Protected Sub New(ByVal dummy As Boolean)
		End Sub
	End Class
End Namespace
