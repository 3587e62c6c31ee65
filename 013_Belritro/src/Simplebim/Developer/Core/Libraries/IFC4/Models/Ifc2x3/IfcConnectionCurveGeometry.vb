' Wraps a connection curve geometry row and exposes the two curves of a connection, one on the
' relating element and one on the related element, as referenced entities.
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC.Core
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	''' <summary>
	''' Normatív definíció: https://standards.buildingsmart.org/IFC/DEV/IFC4/ADD2/HTML/link/ifcconnectioncurvegeometry.htm
	''' </summary>
	Public Class IfcConnectionCurveGeometry
		Inherits IfcConnectionGeometry
		Public Sub New(ByVal row As DataCube.DataModel.Row)
			MyBase.New(row)
		End Sub
		Public Sub New(ByVal model As DataCube.DataModel.Model)
			MyBase.New(True)
			SetTable(model.Tables(TableNames.IFCCONNECTIONCURVEGEOMETRY), False)
		End Sub
		Public Property CurveOnRelatingElement() As Ifc2x3Base
			Get
				' Returns the Factory wrapper of the referenced row as the general Ifc2x3Base
				' type, with no check that it is a curve.
				Return Factory.GetWrapper(GetReferencedRow(PropertyNames.CURVEONRELATINGELEMENT))
			End Get
			Set(value As Ifc2x3Base)
				SetReferencedRow(PropertyNames.CURVEONRELATINGELEMENT, value.Row)
			End Set
		End Property
		Public Property CurveOnRelatedElement() As Ifc2x3Base
			Get
				Return Factory.GetWrapper(GetReferencedRow(PropertyNames.CURVEONRELATEDELEMENT))
			End Get
			Set(value As Ifc2x3Base)
				SetReferencedRow(PropertyNames.CURVEONRELATEDELEMENT, value.Row)
			End Set
		End Property

	End Class
End Namespace
