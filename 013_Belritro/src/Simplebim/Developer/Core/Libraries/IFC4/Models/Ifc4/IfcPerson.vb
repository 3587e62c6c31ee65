' Exposes a model row as an IFC4 person: three string attributes plus two ordered reference lists,
' roles and addresses, which the getters turn into wrappers through the factory and the setters
' turn back into rows.
Option Strict Off
Option Explicit On
Option Infer On

Imports System.Collections.Generic
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataDictionary

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

	Public Class IfcPerson
		Inherits Ifc4Base

		Public Sub New(row As Row)

			MyBase.New(row)

		End Sub

		Public Sub New(model As Model)

			' Calls the parameterless base constructor, as the class derives from Ifc4Base
			' directly; the table is then looked up by name in the model.
			MyBase.New()

			Dim tb As Table = model.Tables(Ifc4TableNames.IfcPerson)
			SetTable(tb, False)

		End Sub

#Region "Properties"

		Public Property Identification As String
			Get
				Return GetStringValue(Ifc4TableFields.IfcPersonIdentification)
			End Get
			Set(value As String)
				SetStringValueIfChanged(Ifc4TableFields.IfcPersonIdentification, value)
			End Set
		End Property

		Public Property FamilyName As String
			Get
				Return GetStringValue(Ifc4TableFields.IfcPersonFamilyName)
			End Get
			Set(value As String)
				SetStringValueIfChanged(Ifc4TableFields.IfcPersonFamilyName, value)
			End Set
		End Property

		Public Property GivenName As String
			Get
				Return GetStringValue(Ifc4TableFields.IfcPersonGivenName)
			End Get
			Set(value As String)
				SetStringValueIfChanged(Ifc4TableFields.IfcPersonGivenName, value)
			End Set
		End Property

		Public Property Roles As List(Of IfcActorRole)
			Get
				Dim fList As New List(Of IfcActorRole)
				' Each read builds a new list, so adding to or removing from it does not touch the
				' model until it is assigned back; with no stored roles the result is empty, never
				' Nothing.
				Dim ifcrl As List(Of Row) = GetReferencedRowList(Ifc4TableFields.IfcPersonRoles)
				If ifcrl IsNot Nothing AndAlso ifcrl.Count > 0 Then
					Dim ifcW As Ifc4Base
					For Each row As Row In ifcrl
						ifcW = Factory.GetWrapper(row)
						' A row whose wrapper is missing or not an actor role is dropped, so the
						' count can be lower than the stored one; the TypeOf test also keeps the
						' implicit narrowing in Add from failing.
						If ifcW IsNot Nothing AndAlso TypeOf ifcW Is IfcActorRole Then
							fList.Add(ifcW)
						End If
					Next
				End If
				Return fList
			End Get
			Set(value As List(Of IfcActorRole))
				Dim ifcrl As New List(Of Row)
				For Each ifcW As IfcActorRole In value
					ifcrl.Add(ifcW.Row)
				Next
				SetReferencedRowList(Ifc4TableFields.IfcPersonRoles, ifcrl)
			End Set
		End Property

		Public Property Addresses As List(Of IfcAddress)
			Get
				Dim fList As New List(Of IfcAddress)
				Dim ifcrl As List(Of Row) = GetReferencedRowList(Ifc4TableFields.IfcPersonAddresses)
				If ifcrl IsNot Nothing AndAlso ifcrl.Count > 0 Then
					Dim ifcW As Ifc4Base
					For Each row As Row In ifcrl
						ifcW = Factory.GetWrapper(row)
						If ifcW IsNot Nothing AndAlso TypeOf ifcW Is IfcAddress Then
							fList.Add(ifcW)
						End If
					Next
				End If
				Return fList
			End Get
			Set(value As List(Of IfcAddress))
				Dim ifcrl As New List(Of Row)
				' value and every element must not be Nothing, since each Row is read; the list
				' order becomes the stored reference order.
				For Each ifcW As IfcAddress In value
					ifcrl.Add(ifcW.Row)
				Next
				SetReferencedRowList(Ifc4TableFields.IfcPersonAddresses, ifcrl)
			End Set
		End Property

#End Region

	End Class

End Namespace
