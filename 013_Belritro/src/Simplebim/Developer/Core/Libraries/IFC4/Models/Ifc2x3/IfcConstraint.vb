' Abstract base for constraint wrappers that holds the attributes shared by all constraints: five
' string values stored under their property names and two references, the creating actor and the
' creation time. Strings go through GetStringValue and SetStringValueIfChanged, while references
' are stored as rows and returned as Factory wrappers.
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC.Core
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	''' <summary>
	''' Normatív definíció: https://standards.buildingsmart.org/IFC/DEV/IFC4/ADD2/HTML/link/ifcconstraint.htm
	''' </summary>
	Public MustInherit Class IfcConstraint
		Inherits Ifc2x3Base
		Protected Sub New(ByVal row As DataCube.DataModel.Row)
			MyBase.New(row)
		End Sub
		''' <summary>
		''' The flag is not forwarded, and Ifc2x3Base's parameterless constructor runs implicitly,
		''' as in IfcConnectionGeometry.
		''' </summary>
		Protected Sub New(ByVal dummy As Boolean)
		End Sub
		Public Property Name() As String
			Get
				Return GetStringValue(PropertyNames.NAME)
			End Get
			Set(ByVal value As String)
				SetStringValueIfChanged(PropertyNames.NAME, value)
			End Set
		End Property
		Public Property Description() As String
			Get
				Return GetStringValue(PropertyNames.DESCRIPTION)
			End Get
			Set(ByVal value As String)
				SetStringValueIfChanged(PropertyNames.DESCRIPTION, value)
			End Set
		End Property
		Public Property ConstraintGrade() As String
			Get
				Return GetStringValue(PropertyNames.CONSTRAINTGRADE)
			End Get
			Set(ByVal value As String)
				SetStringValueIfChanged(PropertyNames.CONSTRAINTGRADE, value)
			End Set
		End Property
		Public Property ConstraintSource() As String
			Get
				Return GetStringValue(PropertyNames.CONSTRAINTSOURCE)
			End Get
			Set(ByVal value As String)
				SetStringValueIfChanged(PropertyNames.CONSTRAINTSOURCE, value)
			End Set
		End Property
		Public Property CreatingActor() As Ifc2x3Base
			Get
				' The result is the general Ifc2x3Base that the factory returns for the referenced
				' row, with no type check.
				Return Factory.GetWrapper(GetReferencedRow(PropertyNames.CREATINGACTOR))
			End Get
			Set(value As Ifc2x3Base)
				SetReferencedRow(PropertyNames.CREATINGACTOR, value.Row)
			End Set
		End Property
		Public Property CreationTime() As Ifc2x3Base
			Get
				Return Factory.GetWrapper(GetReferencedRow(PropertyNames.CREATIONTIME))
			End Get
			Set(value As Ifc2x3Base)
				' The value's Row is read, so assigning Nothing raises a NullReferenceException.
				SetReferencedRow(PropertyNames.CREATIONTIME, value.Row)
			End Set
		End Property
		Public Property UserDefinedGrade() As String
			Get
				Return GetStringValue(PropertyNames.USERDEFINEDGRADE)
			End Get
			Set(ByVal value As String)
				SetStringValueIfChanged(PropertyNames.USERDEFINEDGRADE, value)
			End Set
		End Property

	End Class
End Namespace
