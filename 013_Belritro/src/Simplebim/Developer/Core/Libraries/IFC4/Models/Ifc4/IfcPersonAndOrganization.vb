' Exposes a model row as an IFC4 pairing of a person and an organization plus an ordered role
' list, all held as references to other rows and read back as typed wrappers.
Option Strict Off
Option Explicit On
Option Infer On

Imports System.Collections.Generic
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataDictionary

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

	Public Class IfcPersonAndOrganization
		Inherits Ifc4Base

		Public Sub New(row As Row)

			MyBase.New(row)

		End Sub

		Public Sub New(model As Model)

			MyBase.New()

			Dim tb As Table = model.Tables(Ifc4TableNames.IfcPersonAndOrganization)
			SetTable(tb, False)

		End Sub

#Region "Properties"

		Public Property ThePerson As IfcPerson
			Get
				' Returns Nothing when the factory gives no wrapper or one that is not a person;
				' TheOrganization follows the same rule for organizations.
				Dim ifcW As Ifc4Base = Factory.GetWrapper(GetReferencedRow(Ifc4TableFields.IfcPersonAndOrganizationThePerson))
				If ifcW IsNot Nothing AndAlso TypeOf ifcW Is IfcPerson Then
					Return ifcW
				Else
					Return Nothing
				End If
			End Get
			Set(value As IfcPerson)
				' value must not be Nothing, because its Row is read before the reference is set.
				SetReferencedRow(Ifc4TableFields.IfcPersonAndOrganizationThePerson, value.Row)
			End Set
		End Property

		Public Property TheOrganization As IfcOrganization
			Get
				Dim ifcW As Ifc4Base = Factory.GetWrapper(GetReferencedRow(Ifc4TableFields.IfcPersonAndOrganizationTheOrganization))
				If ifcW IsNot Nothing AndAlso TypeOf ifcW Is IfcOrganization Then
					Return ifcW
				Else
					Return Nothing
				End If
			End Get
			Set(value As IfcOrganization)
				SetReferencedRow(Ifc4TableFields.IfcPersonAndOrganizationTheOrganization, value.Row)
			End Set
		End Property

		Public Property Roles As List(Of IfcActorRole)
			Get
				Dim fList As New List(Of IfcActorRole)
				' Same conversion as IfcPerson.Roles but on this class's own field: a new list per
				' read, non-role rows dropped, and an empty list when nothing is stored.
				Dim ifcrl As List(Of Row) = GetReferencedRowList(Ifc4TableFields.IfcPersonAndOrganizationRoles)
				If ifcrl IsNot Nothing AndAlso ifcrl.Count > 0 Then
					Dim ifcW As Ifc4Base
					For Each row As Row In ifcrl
						ifcW = Factory.GetWrapper(row)
						If ifcW IsNot Nothing AndAlso TypeOf ifcW Is IfcActorRole Then
							fList.Add(ifcW)
						End If
					Next
				End If
				Return fList
			End Get
			Set(value As List(Of IfcActorRole))
				Dim ifcrl As New List(Of Row)
				' Element order is kept as the stored order; value and its elements must not be
				' Nothing.
				For Each ifcW As IfcActorRole In value
					ifcrl.Add(ifcW.Row)
				Next
				SetReferencedRowList(Ifc4TableFields.IfcPersonAndOrganizationRoles, ifcrl)
			End Set
		End Property

#End Region

	End Class

End Namespace
