' Exposes a model row as an IFC4 path whose edge list is stored as an ordered list of row
' references and converted to and from oriented-edge wrappers.
Option Strict Off
Option Explicit On
Option Infer On

Imports System.Collections.Generic
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataDictionary

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

	Public Class IfcPath
		Inherits IfcTopologicalRepresentationItem

		Public Sub New(row As Row)

			MyBase.New(row)

		End Sub

		Public Sub New(model As Model)

			MyBase.New(True)

			Dim tb As Table = model.Tables(Ifc4TableNames.IfcPath)
			SetTable(tb, False)

		End Sub

#Region "Properties"

		Public Property EdgeList As List(Of IfcOrientedEdge)
			Get
				' The list is built fresh on every read, so edits to it are not stored until it is
				' assigned back; with no stored references the result is an empty list, not
				' Nothing.
				Dim fList As New List(Of IfcOrientedEdge)
				Dim ifcrl As List(Of Row) = GetReferencedRowList(Ifc4TableFields.IfcPathEdgeListOrder)
				If ifcrl IsNot Nothing AndAlso ifcrl.Count > 0 Then
					Dim ifcW As Ifc4Base
					For Each row As Row In ifcrl
						ifcW = Factory.GetWrapper(row)
						' A row is skipped when it has no wrapper or its wrapper is of another
						' type, so the result can be shorter than the stored list.
						If ifcW IsNot Nothing AndAlso TypeOf ifcW Is IfcOrientedEdge Then
							fList.Add(ifcW)
						End If
					Next
				End If
				Return fList
			End Get
			Set(value As List(Of IfcOrientedEdge))
				Dim ifcrl As New List(Of Row)
				' value and each element must not be Nothing, since each Row is read; the element
				' order becomes the stored order.
				For Each ifcW As IfcOrientedEdge In value
					ifcrl.Add(ifcW.Row)
				Next
				SetReferencedRowList(Ifc4TableFields.IfcPathEdgeListOrder, ifcrl)
			End Set
		End Property

#End Region

	End Class

End Namespace
