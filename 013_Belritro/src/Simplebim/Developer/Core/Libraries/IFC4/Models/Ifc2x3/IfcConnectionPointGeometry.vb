' Wraps a connection point geometry row and exposes the connection point on the relating element
' and the one on the related element as referenced entities. Unlike its abstract parent it can be
' instantiated, and its protected flag constructor is the one IfcConnectionPointEccentricity
' reaches through MyBase.New(True).
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC.Core
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	''' <summary>
	''' Normatív definíció: https://standards.buildingsmart.org/IFC/DEV/IFC4/ADD2/HTML/link/ifcconnectionpointgeometry.htm
	''' </summary>
	Public Class IfcConnectionPointGeometry
		Inherits IfcConnectionGeometry
		Public Sub New(ByVal row As DataCube.DataModel.Row)
			MyBase.New(row)
		End Sub
		Protected Sub New(ByVal dummy As Boolean)
			MyBase.New(dummy)
		End Sub
		Public Sub New(ByVal model As DataCube.DataModel.Model)
			MyBase.New(True)
			SetTable(model.Tables(TableNames.IFCCONNECTIONPOINTGEOMETRY), False)
		End Sub
		Public Property PointOnRelatingElement() As Ifc2x3Base
			Get
				Return Factory.GetWrapper(GetReferencedRow(PropertyNames.POINTONRELATINGELEMENT))
			End Get
			Set(value As Ifc2x3Base)
				' Assigning Nothing fails, since the value's Row is read.
				SetReferencedRow(PropertyNames.POINTONRELATINGELEMENT, value.Row)
			End Set
		End Property
		Public Property PointOnRelatedElement() As Ifc2x3Base
			Get
				Return Factory.GetWrapper(GetReferencedRow(PropertyNames.POINTONRELATEDELEMENT))
			End Get
			Set(value As Ifc2x3Base)
				SetReferencedRow(PropertyNames.POINTONRELATEDELEMENT, value.Row)
			End Set
		End Property

	End Class
End Namespace
