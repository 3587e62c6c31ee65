' Wraps a connected face set row and maps its face list between model rows and IfcFace objects:
' reads build a list from the referenced rows, and writes replace the stored list with the faces'
' rows.
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC.Core
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	''' <summary>
	''' Normatív definíció: http://www.buildingsmart-tech.org/ifc/IFC4/final/html/link/ifcconnectedfaceset.htm
	''' </summary>
	Public Class IfcConnectedFaceSet
		Inherits IfcTopologicalRepresentationItem
		Public Sub New(ByVal row As DataCube.DataModel.Row)
			MyBase.New(row)
		End Sub
		Protected Sub New(ByVal dummy As Boolean)
			MyBase.New(dummy)
		End Sub
		Public Sub New(ByVal model As DataCube.DataModel.Model)
			MyBase.New(True)
			SetTable(model.Tables(TableNames.IFCCONNECTEDFACESET), False)
		End Sub
		Public Property CfsFaces() As List(Of IfcFace)
			Get
				' A new list is built on every read, so editing it changes nothing in the model
				' until it is assigned back.
				Dim result As New List(Of IfcFace)()
				Dim rows = GetReferencedRowList(PropertyNames.CFSFACES)
				If rows IsNot Nothing AndAlso rows.Count > 0 Then
					Dim wrapper As Ifc2x3Base
					For Each r As DataCube.DataModel.Row In rows
						wrapper = Factory.GetWrapper(r)
						' Rows with no wrapper or with a wrapper of another type are dropped, so
						' three rows with one non-face give two faces.
						If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcFace Then
							result.Add(TryCast(wrapper, IfcFace))
						End If
					Next
				End If
				Return result
			End Get
			Set(value As List(Of IfcFace))
				Dim result As New List(Of DataCube.DataModel.Row)()
				' Order is kept, and both value and each of its elements must not be Nothing.
				For Each r As IfcFace In value
					result.Add(r.Row)
				Next
				SetReferencedRowList(PropertyNames.CFSFACES, result)
			End Set
		End Property
	End Class
End Namespace
