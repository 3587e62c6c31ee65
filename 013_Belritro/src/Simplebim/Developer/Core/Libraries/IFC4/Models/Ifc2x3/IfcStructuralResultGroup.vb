' Wraps a row as a structural result group with a string theory type, a nullable linearity flag
' and a load-group reference that is resolved through the factory.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcStructuralResultGroup

	Inherits IfcGroup


	Sub New(row As DataCube.DataModel.Row)
		MyBase.New(row)
	End Sub


	Sub New(model As DataCube.DataModel.Model)
		MyBase.New(dummy:=True)
		Dim tb As DataCube.DataModel.Table = model.Tables(Constants.STRUCTURALRESULTGROUP)
		SetTable(tb, False)
	End Sub

	Public Property TheoryType() As String
		Get
			Return GetStringValue(Constants.THEORYTYPE)
		End Get
		Set(value As String)
			SetStringValueIfChanged(Constants.THEORYTYPE, value)
		End Set
	End Property

	Public Property ResultForLoadGroup() As IfcStructuralLoadGroup
		Get
			' Returns Nothing when no load group is referenced or the referenced row wraps some
			' other type.
			Dim wr As Ifc2x3Base = Factory.GetWrapper(GetReferencedRow(Constants.RESULTFORLOADGROUP))
			If wr IsNot Nothing AndAlso TypeOf wr Is IfcStructuralLoadGroup Then Return DirectCast(wr, IfcStructuralLoadGroup)
			Return Nothing
		End Get
		Set(value As IfcStructuralLoadGroup)
			' Nothing clears the reference.
			SetReferencedRow(Constants.RESULTFORLOADGROUP, If(value Is Nothing, Nothing, value.Row))
		End Set
	End Property

	Public Property IsLinear() As Boolean?
		Get
			' Boolean? lets an unset flag read back as Nothing rather than False.
			Return GetBooleanValue(Constants.ISLINEAR)
		End Get
		Set(value As Boolean?)
			SetBooleanValueIfChanged(Constants.ISLINEAR, value)
		End Set
	End Property
End Class
End Namespace
