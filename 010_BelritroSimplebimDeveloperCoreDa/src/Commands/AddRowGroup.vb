' Creates a named manual row group in a model, with an optional classification, rows and parent
' group. The public constructors build a top-level group with no removed-group key (-1), while the
' Friend constructor also carries a parent and a removed group's key value. Execute runs inside a
' Transaction: it adds the group, resolves the parent through the transaction, fills the group,
' builds a RemoveRowGroup as the undo command and records a key mapping in the transaction. Undo
' stays Nothing until Execute succeeds.
Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query

Namespace Commands
	
	Public Class AddRowGroup
		Inherits ModelDataCommandBase

		Private m_Name As String
		Private m_GroupType As RowGroupType
		Private m_Classification As ClassificationBase
		Private m_Rows As IEnumerable(Of Row)
		Private m_Rule As ModelRowQueryBase
		Private m_ParentGroup As RowGroupBase
		''' <summary>
		''' Key value handed to transaction.MapRowGroupKeyValue with the new group's key; -1 when
		''' built through a public constructor.
		''' </summary>
		Private m_RemovedGroupKeyValue As Integer
		Private m_Model As Model
		''' <summary>
		''' Assigned only on a successful Execute, so Undo returns Nothing before that or after a
		''' failure.
		''' </summary>
		Private m_Undo As RemoveRowGroup

		Public Sub New(name As String, rows As IEnumerable(Of Row), model As Model)
			Me.New(name, Nothing, rows, model)
		End Sub

		Public Sub New(name As String, classification As ClassificationBase, rows As IEnumerable(Of Row), model As Model)
			Me.New(-1, name, classification, rows, Nothing, model)
		End Sub

		''' <summary>
		''' Lets a re-created group carry a removed group's key value and parent, so the transaction
		''' can map the old key to the new group.
		''' </summary>
		Friend Sub New(removedGroupKeyValue As Integer, name As String, classification As ClassificationBase, rows As IEnumerable(Of Row), parentGroup As RowGroupBase, model As Model)
			MyBase.New()
			m_RemovedGroupKeyValue = removedGroupKeyValue
			m_Name = name
			m_GroupType = RowGroupType.Manual
			m_Classification = classification
			m_ParentGroup = parentGroup
			m_Model = model
			m_Rows = rows
			m_Rule = Nothing
		End Sub

		Public ReadOnly Property Name As String
			Get
				Return m_Name
			End Get
		End Property

		Public ReadOnly Property GroupType As RowGroupType
			Get
				Return m_GroupType
			End Get
		End Property

		Public ReadOnly Property Classification As ClassificationBase
			Get
				Return m_Classification
			End Get
		End Property

		Public ReadOnly Property Rows As ReadOnlyCollection(Of Row)
			Get
				' Copies the rows into a new list on every call, so callers cannot change the
				' command's rows; with no rows the collection is empty.
				Dim r As List(Of Row) = If(m_Rows Is Nothing, New List(Of Row)(), New List(Of Row)(m_Rows))
				Return New ReadOnlyCollection(Of Row)(r)
			End Get
		End Property

		Public ReadOnly Property Rule As ModelRowQueryBase
			Get
				Return m_Rule
			End Get
		End Property

		Public Overrides ReadOnly Property IsUndoable As Boolean
			Get
				Return True
			End Get
		End Property

		Public Overrides ReadOnly Property Model As Model
			Get
				Return m_Model
			End Get
		End Property

		Public Overrides ReadOnly Property Undo As CommandBase
			Get
				Return m_Undo
			End Get
		End Property

		Friend Function Execute(transaction As Transaction) As Boolean
			Try
				Dim group As RowGroupBase = Nothing
				If (Me.GroupType = RowGroupType.Ungrouped) Then
					Throw New ArgumentException("")
				End If
				group = Me.Model.Groups.Add(Me.Name, Me.GroupType, Me.Classification)
				If (m_ParentGroup IsNot Nothing) Then
					' The stored parent is resolved through the transaction against Me.Model
					' rather than assigned directly.
					group.ParentGroup = transaction.GetRowGroupFromOther(m_ParentGroup, Me.Model)
				End If
				If (m_Rows IsNot Nothing) Then
					DirectCast(group, ManualRowGroup).AddRows(m_Rows)
				ElseIf (Me.Rule IsNot Nothing) Then
					DirectCast(group, RuleBasedRowGroup).Rule = Me.Rule
				End If
				' Built after the group is filled, so the undo command refers to the exact group
				' this call created.
				m_Undo = New RemoveRowGroup(group, Me.Model)
				transaction.MapRowGroupKeyValue(m_RemovedGroupKeyValue, group.GetKeyValue())
				Return True
			Catch ex As Exception
				' Any exception is reported under this title and turned into a False result.
				Application.ReportError("Add row group", ex)
				Return False
			End Try
		End Function

	End Class
End Namespace
