' Removes rows from a manual row group as an undoable command. Execute first maps the stored group
' and rows to their current instances through the trackers, then removes them and keeps an
' AddRowsToRowGroup holding only the rows really removed, which Undo returns; before any removal
' Undo is Nothing.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Query

Namespace Commands
Partial Public Class RemoveRowsFromRowGroup
    Inherits ModelDataCommandBase

    Private mGroup As ManualRowGroup
    Private mRows As RowCollection
    Private mModel As Model
    Private mUndoCommand As AddRowsToRowGroup

    Public Sub New(ByVal group As ManualRowGroup, ByVal rows As IEnumerable(Of Row))
        mGroup = group
        mModel = mGroup.Model
        mRows = New RowCollection(rows)
    End Sub

    Public ReadOnly Property Group As ManualRowGroup
        Get
            Return mGroup
        End Get
    End Property

    Public ReadOnly Property Rows As RowReadOnlyCollection
        Get
            Return mRows.AsReadOnly
        End Get
    End Property

    Friend Function Execute(ByVal rowGroupTracker As RowGroupTracker, ByVal rowTracker As RowTracker) As Boolean
        ' The resolved references overwrite the stored ones, so a repeated Execute starts from the
        ' last mapping.
        mGroup = CType(rowGroupTracker.GetCurrentGroup(mGroup, Model), ManualRowGroup)
        mRows = MapRows(mRows, rowTracker, Model)
        Dim removedRows As RowReadOnlyCollection = mGroup.RemoveRows(mRows)
        ' With nothing removed no undo is built and False is returned, leaving any earlier undo
        ' command in place.
        If removedRows.Count <> 0 Then
            mUndoCommand = New AddRowsToRowGroup(mGroup, removedRows)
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
            Return mModel
        End Get
    End Property

    Public Overrides ReadOnly Property Undo As CommandBase
        Get
            Return mUndoCommand
        End Get
    End Property

End Class
End Namespace
