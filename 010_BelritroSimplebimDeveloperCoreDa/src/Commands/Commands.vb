' Four undoable commands that change one setting on a row group: its classification, whether it
' collects rows from child groups, one group property value, or its name. Each constructor stores
' the group, the requested value and the group's model. Each Execute follows the same steps. It
' first replaces Group with what the RowGroupTracker returns for it. It then compares the current
' setting with the requested one and returns False, changing nothing, when they match. Otherwise
' it builds an inverse command of the same type that holds the old value as Undo, and applies the
' new value.
Option Strict On
Option Explicit On

Imports System.Drawing
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Commands
	''' <summary>
	''' Sets a row group classification.
	''' </summary>
	Public Class SetRowGroupClassification

		Inherits ModelDataCommandBase

		''' <summary>
		''' Taken from the group at construction, so Model is fixed even though Execute later
		''' reassigns Group.
		''' </summary>
		Private _Model As Model
		''' <summary>
		''' Stays Nothing until an Execute call makes a change; it then holds a command that sets
		''' the previous classification back.
		''' </summary>
		Private _Undo As SetRowGroupClassification

#Region " Constructors "

		''' <summary>
		''' Kept private so every instance is built through the public constructor, which always
		''' sets Group and Model.
		''' </summary>
		Private Sub New()
		End Sub

		Public Sub New(ByVal g As RowGroupBase, c As ClassificationBase)
			MyBase.New()
			Me.Group = g
			Me.Classification = c
			Me._Model = g.Model
		End Sub

#End Region

#Region " Properties "

		Public ReadOnly Property Group As RowGroupBase

		Public ReadOnly Property Classification As ClassificationBase

#End Region

#Region " Overrides "

		Friend Overloads Function Execute(ByVal rowGroupTracker As RowGroupTracker) As Boolean

			' Writes the backing field of the read-only Group property, so the comparison, the
			' undo command and the assignment all act on the tracker's current instance.
			_Group = rowGroupTracker.GetCurrentGroup(Me.Group, Me.Model)
			Dim c = Me.Group.Classification

			Select Case True

				' If both classifications are Nothing, or both are set and compare equal, nothing
				' changes. A mixed case falls out of the Select and counts as a change. For
				' example, current Nothing and requested X gives an undo command that sets Nothing
				' back.
				Case Me.Classification Is Nothing And c Is Nothing
					Return False

				Case Not Me.Classification Is Nothing And Not c Is Nothing
					If Me.Classification = c Then Return False

			End Select

			' Built from the old value c before the assignment below overwrites it.
			_Undo = New SetRowGroupClassification(Me.Group, c)
			Me.Group.Classification = Me.Classification

			Return True

		End Function

		Public Overrides ReadOnly Property IsUndoable As Boolean
			Get
				Return True
			End Get
		End Property


		Public Overrides ReadOnly Property Model As Model
			Get
				Return Me._Model
			End Get
		End Property


		Public Overrides ReadOnly Property Undo As CommandBase
			Get
				Return Me._Undo
			End Get
		End Property


#End Region

	End Class

	''' <summary>
	''' Sets whether a row group collects rows from its child groups.
	''' </summary>
	Public Class SetRowGroupCollectRowsFromChildGroups


		Inherits ModelDataCommandBase

		''' <summary>
		''' Like the classification command, the model is kept from construction and the undo stays
		''' Nothing until a change.
		''' </summary>
		Private _Model As Model
		Private _Undo As SetRowGroupCollectRowsFromChildGroups

#Region " Constructors "

		Private Sub New()
		End Sub

		Public Sub New(ByVal g As RowGroupBase, v As Boolean)
			MyBase.New()
			Me.Group = g
			Me.CollectRowsFromChildGroups = v
			Me._Model = g.Model
		End Sub

#End Region

#Region " Properties "

		Public ReadOnly Property Group As RowGroupBase

		Public ReadOnly Property CollectRowsFromChildGroups As Boolean


#End Region

#Region " Overrides "

		Friend Overloads Function Execute(ByVal rowGroupTracker As RowGroupTracker) As Boolean

			_Group = rowGroupTracker.GetCurrentGroup(Me.Group, Me.Model)

			If Not Me.Group.CollectRowsFromChildGroups = Me.CollectRowsFromChildGroups Then

				' The old flag is read before the assignment, so the undo command restores it. For
				' example, an old value of False gives an undo command that sets False.
				_Undo = New SetRowGroupCollectRowsFromChildGroups(Me.Group, Me.Group.CollectRowsFromChildGroups)
				Me.Group.CollectRowsFromChildGroups = Me.CollectRowsFromChildGroups

				Return True

			End If

			Return False

		End Function

		Public Overrides ReadOnly Property IsUndoable As Boolean
			Get
				Return True
			End Get
		End Property


		Public Overrides ReadOnly Property Model As Model
			Get
				Return Me._Model
			End Get
		End Property


		Public Overrides ReadOnly Property Undo As CommandBase
			Get
				Return Me._Undo
			End Get
		End Property

#End Region

	End Class

	Public Class SetRowGroupPropertyValue

		Inherits ModelDataCommandBase

		Private _Model As Model
		Private _Undo As SetRowGroupPropertyValue

#Region " Constructors "

		Private Sub New()
		End Sub

		Public Sub New(ByVal g As RowGroupBase, ByVal v As IdentityBase, ByVal a As CellValueBase)
			MyBase.New()
			Me.Group = g
			Me.PropertyIdentity = v
			Me.Value = a
			Me._Model = g.Model
		End Sub

#End Region

#Region " Properties "

		Public ReadOnly Property Group As RowGroupBase

		Public ReadOnly Property PropertyIdentity As IdentityBase

		Public ReadOnly Property Value As CellValueBase


#End Region

#Region " Overrides "

		Friend Overloads Function Execute(ByVal rowGroupTracker As RowGroupTracker) As Boolean

			_Group = rowGroupTracker.GetCurrentGroup(Me.Group, Me.Model)
			' The lookup yields Nothing when the group has no property with this identity; Execute
			' then returns False and records no undo.
			Dim p As RowGroupProperty = Me.Group.GroupProperties(Me.PropertyIdentity)

			If p Is Nothing Then Return False

			Dim changed As Boolean

			' A missing value on both sides is no change, a value present on only one side is a
			' change, and two values are compared with =. For example, an existing value of 5 and
			' a requested Nothing counts as changed.
			Select Case True

				Case Not p.HasValue And Me.Value Is Nothing
					changed = False

				Case p.HasValue And Me.Value Is Nothing
					changed = True

				Case Not p.HasValue And Not Me.Value Is Nothing
					changed = True

				Case Else
					changed = Not p.Value = Me.Value

			End Select

			If Not changed Then Return False

			_Undo = New SetRowGroupPropertyValue(Me.Group, Me.PropertyIdentity, p.Value)

			' The result of Execute is whatever TrySetValue reports, not simply True.
			Return Me.Group.GroupProperties.TrySetValue(Me.PropertyIdentity, Me.Value)

		End Function

		Public Overrides ReadOnly Property IsUndoable As Boolean
			Get
				Return True
			End Get
		End Property


		Public Overrides ReadOnly Property Model As Model
			Get
				Return Me._Model
			End Get
		End Property


		Public Overrides ReadOnly Property Undo As CommandBase
			Get
				Return Me._Undo
			End Get
		End Property


#End Region

	End Class


	Public Class SetRowGroupName

		Inherits ModelDataCommandBase

		Private _Model As Model
		Private _Undo As SetRowGroupName

#Region " Constructors "

		Private Sub New()
		End Sub

		Public Sub New(ByVal g As RowGroupBase, ByVal n As String)
			MyBase.New()
			Me.Group = g
			Me.Name = n
			Me._Model = g.Model
		End Sub

#End Region

#Region " Properties "

		Public ReadOnly Property Group As RowGroupBase

		Public ReadOnly Property Name As String

#End Region

#Region " Overrides "

		Friend Overloads Function Execute(ByVal rowGroupTracker As RowGroupTracker) As Boolean

			_Group = rowGroupTracker.GetCurrentGroup(Me.Group, Me.Model)

			Dim n As String
			n = Me.Group.Name

			' VB string = treats Nothing and "" as equal, so setting "" on a group whose name is
			' Nothing returns False and creates no undo.
			If Not n = Me.Name Then
				_Undo = New SetRowGroupName(Me.Group, n)
				Me.Group.Name = Me.Name
				Return True
			End If

			Return False

		End Function

		Public Overrides ReadOnly Property IsUndoable As Boolean
			Get
				Return True
			End Get
		End Property


		Public Overrides ReadOnly Property Model As Model
			Get
				Return Me._Model
			End Get
		End Property


		Public Overrides ReadOnly Property Undo As CommandBase
			Get
				Return Me._Undo
			End Get
		End Property

#End Region

	End Class
End Namespace
