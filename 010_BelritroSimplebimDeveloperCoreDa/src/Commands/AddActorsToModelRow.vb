' Adds 3D actors, identified by their keys, to a model row's reference geometry as an undoable
' command. The keys are copied when the command is built. Execute first swaps the stored row for
' the row tracker's current row. It then adds each key and keeps only the keys the geometry
' reports as newly added. Only those keys go into the RemoveActorsFromModelRow undo command, so
' undo never removes an actor that was there before.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace Commands
''' <summary>
''' Command to add 3D actors to a model row.
''' </summary>
Public Class AddActorsToModelRow : Inherits ModelDataCommandBase

#Region "Fields"
    ''' <summary>
    ''' Replaced in Execute by the tracker's current row, while mTable keeps the table captured at
    ''' construction or set through SetTable.
    ''' </summary>
    Private mRow As Row
    Private mTable As Table

    ''' <summary>
    ''' Filled once in the constructor from a copy of the caller's sequence, so later changes to
    ''' that sequence do not affect the command.
    ''' </summary>
    Private ReadOnly mActorKeys As List(Of Actor3DKey)

    ''' <summary>
    ''' Stays Nothing until an Execute call adds at least one actor.
    ''' </summary>
    Private mUndoCommand As RemoveActorsFromModelRow
#End Region

#Region "Ctor"
    Public Sub New(ByVal row As Row, ByVal items As IEnumerable(Of Actor3D))
        mRow = row
        mTable = mRow.Table

        mActorKeys = New List(Of Actor3DKey)
        For Each actor As Actor3D In items
            mActorKeys.Add(actor.Key)
        Next
    End Sub

    Public Sub New(ByVal row As Row, ByVal items As IEnumerable(Of Actor3DKey))
        mRow = row
        mTable = mRow.Table

        mActorKeys = New List(Of Actor3DKey)
        For Each actor As Actor3DKey In items
            mActorKeys.Add(actor)
        Next
    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' Derived from Table rather than from the row, so a SetTable call changes which model Execute
    ''' hands to the row tracker.
    ''' </summary>
    Public Overrides ReadOnly Property Model() As DataModel.Model
        Get
            Return Table.Model
        End Get
    End Property

    Public ReadOnly Property Row() As DataModel.Row
        Get
            Return mRow
        End Get
    End Property

    Public ReadOnly Property Table() As DataModel.Table
        Get
            Return mTable
        End Get
    End Property

    Friend Sub SetTable(ByVal value As Table)
        mTable = value
    End Sub

    Public ReadOnly Property ActorKeys() As ReadOnlyCollection(Of Actor3DKey)
        Get
            Return mActorKeys.AsReadOnly()
        End Get
    End Property
#End Region

#Region "Methods"
    Friend Function Execute(rowTracker As RowTracker) As Boolean
        ' Must run before the loop, because the Row property used below returns this refreshed
        ' row.
        mRow = rowTracker.GetCurrentRow(mRow, Model)
        ' Check if all actors do not already exist
        Dim absentActorKeys As List(Of Actor3DKey)
        absentActorKeys = New List(Of Actor3DKey)(mActorKeys.Count)
        For Each key As Actor3DKey In mActorKeys
            ' A True result counts as newly added, so keys the geometry already held are left out
            ' of the undo list.
            If Row.ReferenceGeometry3D.AddActor(key) Then
                absentActorKeys.Add(key)
            End If
        Next
        ' If no new actors have been added
        If absentActorKeys.Count = 0 Then Return False
        ' Add the row to existing list of rows (for undo!)
        mUndoCommand = New RemoveActorsFromModelRow(Me.Row, absentActorKeys)
        ' For example, with keys A, B and C where B was already present, the undo command removes
        ' only A and C.
        Return True
    End Function

    Public Overrides ReadOnly Property IsUndoable() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when Execute found nothing new to add, even though IsUndoable is True.
    ''' </summary>
    Public Overrides ReadOnly Property Undo() As CommandBase
        Get
            Return mUndoCommand
        End Get
    End Property

#End Region

End Class
End Namespace
