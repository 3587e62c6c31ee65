' Extends the surface member with a list of subsequent thickness measures and a shape-aspect
' reference that marks where the thickness varies.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcStructuralSurfaceMemberVarying

	Inherits IfcStructuralSurfaceMember


	Sub New(row As DataCube.DataModel.Row)
		MyBase.New(row)
	End Sub


	Sub New(model As DataCube.DataModel.Model)
		MyBase.New(dummy:=True)
		Dim tb As DataCube.DataModel.Table = model.Tables(Constants.STRUCTURALSURFACEMEMBERVARYING)
		SetTable(tb, False)
	End Sub

	Public Property SubsequentThickness() As List(Of Double)
		Get
			' The thickness list is read and written as a whole through the measure-list helpers
			' under one key.
			Return GetMeasureValueList(Constants.SUBSEQUENTTHICKNESS)
		End Get
		Set(value As List(Of Double))
			SetMeasureValueList(Constants.SUBSEQUENTTHICKNESS, value)
		End Set
	End Property

	Public Property VaryingThicknessLocation() As IfcShapeAspect
		Get
			' Yields Nothing when no location is referenced or the referenced row wraps another
			' type.
			Dim wr As Ifc2x3Base = Factory.GetWrapper(GetReferencedRow(Constants.VARYINGTHICKNESSLOCATION))
			If wr IsNot Nothing AndAlso TypeOf wr Is IfcShapeAspect Then Return DirectCast(wr, IfcShapeAspect)
			Return Nothing
		End Get
		Set(value As IfcShapeAspect)
			SetReferencedRow(Constants.VARYINGTHICKNESSLOCATION, value.Row)
		End Set
	End Property
End Class
End Namespace
