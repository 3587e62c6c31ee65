' Abstract base for single-valued quantities that adds an optional Unit reference to the name and
' description inherited from IfcPhysicalQuantity; both constructors forward to that class.
Option Explicit On
Option Infer Off

Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

	Public MustInherit Class IfcPhysicalSimpleQuantity

		Inherits IfcPhysicalQuantity
#Region "Constructors"
		Protected Sub New(row As Row)
			MyBase.New(row)
		End Sub

		Protected Sub New(dummy As Boolean)
			MyBase.New(dummy)
		End Sub

#End Region

#Region "Properties"
		Public Property Unit As IfcNamedUnit
			Get
				Dim theValue As IfcNamedUnit
				Dim internalWrapper As Ifc2x3Base
				internalWrapper = Factory.GetWrapper(GetReferencedRow(IFC4.Models.IFC.IfcPhysicalSimpleQuantity.UnitAttributeName))

				' The getter returns Nothing when no unit row is referenced or when the wrapper is
				' not an IfcNamedUnit, and the setter stores only the Row of the given unit.
				If internalWrapper Is Nothing = False AndAlso TypeOf internalWrapper Is IfcNamedUnit Then
					theValue = CType(internalWrapper, IfcNamedUnit)
				Else
					theValue = Nothing
				End If

				Return theValue
			End Get
			Set(value As IfcNamedUnit)
				SetReferencedRow(IFC4.Models.IFC.IfcPhysicalSimpleQuantity.UnitAttributeName, value.Row)
			End Set
		End Property


#End Region
	End Class

End Namespace
