' Wraps a connection port geometry row with three referenced entities: the port location on the
' relating element, the port location on the related element, and the port's profile. The two
' locations come back as the general Ifc2x3Base type, while ProfileOfPort is narrowed to
' IfcProfileDef.
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC.Core
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	''' <summary>
	''' Normatív definíció: https://standards.buildingsmart.org/IFC/DEV/IFC4/ADD2/HTML/link/ifcconnectionportgeometry.htm
	''' </summary>
	Public Class IfcConnectionPortGeometry
		Inherits IfcConnectionGeometry
		Public Sub New(ByVal row As DataCube.DataModel.Row)
			MyBase.New(row)
		End Sub
		Public Sub New(ByVal model As DataCube.DataModel.Model)
			MyBase.New(True)
			SetTable(model.Tables(TableNames.IFCCONNECTIONPORTGEOMETRY), False)
		End Sub

		Public Property LocationAtRelatingElement() As Ifc2x3Base
			Get
				Return Factory.GetWrapper(GetReferencedRow(PropertyNames.LOCATIONATRELATINGELEMENT))
			End Get
			Set(value As Ifc2x3Base)
				SetReferencedRow(PropertyNames.LOCATIONATRELATINGELEMENT, value.Row)
			End Set
		End Property

		Public Property LocationAtRelatedElement() As Ifc2x3Base
			Get
				Return Factory.GetWrapper(GetReferencedRow(PropertyNames.LOCATIONATRELATEDELEMENT))
			End Get
			Set(value As Ifc2x3Base)
				SetReferencedRow(PropertyNames.LOCATIONATRELATEDELEMENT, value.Row)
			End Set
		End Property
		Public Property ProfileOfPort() As IfcProfileDef
			Get
				Dim wrapper = Factory.GetWrapper(GetReferencedRow(PropertyNames.PROFILEOFPORT))
				' A missing reference or a wrapper of any other type yields Nothing rather than an
				' exception, so callers must check the result.
				If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcProfileDef Then
					Return TryCast(wrapper, IfcProfileDef)
				End If
				Return Nothing
			End Get
			Set(value As IfcProfileDef)
				' The value must not be Nothing, because its Row is what gets stored.
				SetReferencedRow(PropertyNames.PROFILEOFPORT, value.Row)
			End Set
		End Property
	End Class
End Namespace
