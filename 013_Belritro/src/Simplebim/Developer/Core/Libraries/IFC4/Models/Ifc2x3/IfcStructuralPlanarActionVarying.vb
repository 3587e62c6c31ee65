' Wraps a data-model row as a varying planar structural action and resolves its stored row
' references into typed wrappers through the factory. A new instance runs the base dummy
' constructor first, then binds to the model table found by its constant key.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcStructuralPlanarActionVarying

	Inherits IfcStructuralPlanarAction


	Sub New(row As DataCube.DataModel.Row)
		MyBase.New(row)
	End Sub


	Sub New(model As DataCube.DataModel.Model)
		MyBase.New(dummy:=True)
		Dim tb As DataCube.DataModel.Table = model.Tables(Constants.STRUCTURALPLANARACTIONVARYING)
		SetTable(tb, False)
	End Sub

	Public Property VaryingAppliedLoadLocation() As IfcShapeAspect
		Get
			' The getter yields Nothing when no reference is stored or the referenced row wraps
			' another type.
			Dim wr As Ifc2x3Base = Factory.GetWrapper(GetReferencedRow(Constants.VARYINGAPPLIEDLOADLOCATION))
			If wr IsNot Nothing AndAlso TypeOf wr Is IfcShapeAspect Then Return DirectCast(wr, IfcShapeAspect)
			Return Nothing
		End Get
		Set(value As IfcShapeAspect)
			SetReferencedRow(Constants.VARYINGAPPLIEDLOADLOCATION, value.Row)
		End Set
	End Property

	Public Property SubsequentAppliedLoads() As List(Of IfcStructuralLoad)
		Get
			' Each read builds a new list, so editing the returned list stores nothing until it is
			' assigned back. Rows that wrap another type are skipped: three referenced rows with
			' one non-load give a list of two. With no references the result is an empty list, not
			' Nothing.
			Dim lst As New List(Of IfcStructuralLoad)
			Dim lr As List(Of DataCube.DataModel.Row) = GetReferencedRowList(Constants.SUBSEQUENTAPPLIEDLOADS)
			If lr IsNot Nothing AndAlso lr.Count > 0 Then
				For Each row As DataCube.DataModel.Row In lr
					Dim wr As Ifc2x3Base = Factory.GetWrapper(row)
					If wr IsNot Nothing AndAlso TypeOf wr Is IfcStructuralLoad Then
						lst.Add(DirectCast(wr, IfcStructuralLoad))
					End If
				Next
			End If
			Return lst
		End Get
		Set(value As List(Of IfcStructuralLoad))
			Dim lr As New List(Of DataCube.DataModel.Row)
			For Each item In value
				lr.Add(item.Row)
			Next
			SetReferencedRowList(Constants.SUBSEQUENTAPPLIEDLOADS, lr)
		End Set
	End Property
End Class
End Namespace
