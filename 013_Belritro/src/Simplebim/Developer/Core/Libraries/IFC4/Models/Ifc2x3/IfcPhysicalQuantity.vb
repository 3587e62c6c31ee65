' Abstract base for quantity wrappers that adds the Name and Description strings shared by its
' subclasses. The row constructor passes the row on to Ifc2x3Base, and the Boolean constructor
' lets subclasses build an instance before a table is attached.
Option Explicit On
Option Infer Off

Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

	Public MustInherit Class IfcPhysicalQuantity

		Inherits Ifc2x3Base
#Region "Constructors"
		Protected Sub New(row As Row)
			MyBase.New(row)
		End Sub

		''' <summary>
		''' The argument is never read and no base constructor is named, so the parameterless
		''' constructor of Ifc2x3Base runs.
		''' </summary>
		Protected Sub New(dummy As Boolean)
		End Sub

#End Region

#Region "Properties"

		Public Property Name As String
			Get
				Return GetStringValue(IFC4.Models.IFC.IfcPhysicalQuantity.NameAttributeName)
			End Get
			Set(value As String)
				SetStringValueIfChanged(IFC4.Models.IFC.IfcPhysicalQuantity.NameAttributeName, value)
			End Set
		End Property


		Public Property Description As String
			Get
				Return GetStringValue(IFC4.Models.IFC.IfcPhysicalQuantity.DescriptionAttributeName)
			End Get
			Set(value As String)
				SetStringValueIfChanged(IFC4.Models.IFC.IfcPhysicalQuantity.DescriptionAttributeName, value)
			End Set
		End Property


#End Region
	End Class

End Namespace
