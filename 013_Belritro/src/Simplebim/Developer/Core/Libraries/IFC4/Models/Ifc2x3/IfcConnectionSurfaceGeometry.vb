' Wraps a connection surface geometry row and exposes the surface on the relating element and the
' surface on the related element as referenced entities, each read through Factory as a general
' Ifc2x3Base.
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC.Core
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	''' <summary>
	''' Normatív definíció: https://standards.buildingsmart.org/IFC/DEV/IFC4/ADD2/HTML/link/ifcconnectionsurfacegeometry.htm
	''' </summary>
	Public Class IfcConnectionSurfaceGeometry
		Inherits IfcConnectionGeometry
		Public Sub New(ByVal row As DataCube.DataModel.Row)
			MyBase.New(row)
		End Sub
		Public Sub New(ByVal model As DataCube.DataModel.Model)
			MyBase.New(True)
			SetTable(model.Tables(TableNames.IFCCONNECTIONSURFACEGEOMETRY), False)
		End Sub
		Public Property SurfaceOnRelatingElement() As Ifc2x3Base
			Get
				Return Factory.GetWrapper(GetReferencedRow(PropertyNames.SURFACEONRELATINGELEMENT))
			End Get
			Set(value As Ifc2x3Base)
				' Only the value's Row is passed on, so the value must not be Nothing.
				SetReferencedRow(PropertyNames.SURFACEONRELATINGELEMENT, value.Row)
			End Set
		End Property
		Public Property SurfaceOnRelatedElement() As Ifc2x3Base
			Get
				Return Factory.GetWrapper(GetReferencedRow(PropertyNames.SURFACEONRELATEDELEMENT))
			End Get
			Set(value As Ifc2x3Base)
				SetReferencedRow(PropertyNames.SURFACEONRELATEDELEMENT, value.Row)
			End Set
		End Property

	End Class
End Namespace
