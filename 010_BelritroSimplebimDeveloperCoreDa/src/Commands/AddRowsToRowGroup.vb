' Adds rows to a manual row group and builds the command group that reverses it. Execute first
' re-resolves the stored group and rows through the trackers, then adds the rows. Rows that other
' groups lose in the process are collected in a RowGroupsRemovedRows. The undo removes the added
' rows and puts moved rows back into their former manual groups.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Query

Namespace Commands
	Partial Public Class AddRowsToRowGroup
		Inherits ModelDataCommandBase

		Private m_Group As ManualRowGroup
		Private m_Rows As RowCollection
		Private m_Model As Model
		Private m_Undo As ModelCommandGroup

		Public ReadOnly Property Group As ManualRowGroup
			Get
				Return m_Group
			End Get
		End Property

		Public ReadOnly Property Rows As RowReadOnlyCollection
			Get
				Return m_Rows.AsReadOnly
			End Get
		End Property

		Public Sub New(ByVal group As ManualRowGroup, ByVal rows As IEnumerable(Of Row))
			MyBase.New()
			m_Group = group
			' The model is taken from the group passed in and kept even when Execute swaps m_Group
			' for the current instance.
			m_Model = m_Group.Model
			m_Rows = New RowCollection(rows)
		End Sub

		Friend Function Execute(rowGroupTracker As RowGroupTracker, rowTracker As RowTracker) As Boolean
			' Replaces the stored group and rows with the instances the trackers currently map
			' them to, before any change is made.
			m_Group = DirectCast(rowGroupTracker.GetCurrentGroup(m_Group, Me.Model), ManualRowGroup)
			m_Rows = MapRows(m_Rows, rowTracker, Me.Model)
			' Get removed rows collection
			Dim removeRows As New RowGroupsRemovedRows()
			' AddRows returns the rows it added and fills removeRows, keyed by group, with rows
			' taken from other groups.
			Dim addedRows As RowReadOnlyCollection = m_Group.AddRows(m_Rows, removeRows)
			' Nothing added means no undo is built and the command reports False.
			If (addedRows.Count = 0) Then
				Return False
			End If
			m_Undo = New ModelCommandGroup(Me)
			' Example: adding r1 and r2, where r2 came from manual group G, gives an undo of
			' RemoveRowsFromRowGroup(this group, {r1, r2}) then AddRowsToRowGroup(G, {r2}).
			m_Undo.Commands.Add(New RemoveRowsFromRowGroup(m_Group, addedRows))
			For Each kvp As KeyValuePair(Of RowGroupBase, RowReadOnlyCollection) In removeRows
				' Only manual groups get their rows restored; other group kinds are skipped.
				If (Not TypeOf kvp.Key Is ManualRowGroup) Then
					Continue For
				End If
				Dim rowGroup As ManualRowGroup = CType(kvp.Key, ManualRowGroup)
				m_Undo.Commands.Add(New AddRowsToRowGroup(rowGroup, kvp.Value))
			Next

			Return True
		End Function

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

	End Class
End Namespace
