' Removes a set of actor keys from a row's reference geometry as an undoable command. Either
' constructor snapshots the keys. TryExecuteCore first swaps the row for the one the data model
' service returns, then removes each key. It builds an AddActorsToModelRow undo from only the keys
' that were actually removed.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace Commands

    Public Class RemoveActorsFromModelRow
        Inherits ModelDataCommandBase

        Public Overrides ReadOnly Property Model As Model
            Get
                ' Read from the current row, so after TryExecuteCore swaps the row this reflects
                ' the service's row.
                Return Me.Row.Model
            End Get
        End Property

        Private m_Row As Row
        Public ReadOnly Property Row As Row
            Get
                Return Me.m_Row
            End Get
        End Property
        Private m_Actors As List(Of ActorKey)
        Public ReadOnly Property Actors As List(Of ActorKey)
            Get
                Return Me.m_Actors
            End Get
        End Property

        ''' <summary>
        ''' Only each actor's key is kept, so later changes to the actor objects do not affect the
        ''' command.
        ''' </summary>
        Public Sub New(ByVal row As Row, ByVal items As IEnumerable(Of Actor3D))
            Me.m_Row = row
            Me.m_Actors = New List(Of ActorKey)
            For Each lActor As Actor3D In items
                Me.m_Actors.Add(lActor.Key)
            Next
        End Sub

        Public Sub New(ByVal row As Row, ByVal items As IEnumerable(Of ActorKey))
            Me.m_Row = row
            Me.m_Actors = New List(Of ActorKey)
            For Each lActorKey As ActorKey In items
                Me.m_Actors.Add(lActorKey)
            Next
        End Sub

        Public Overrides ReadOnly Property IsUndoable As Boolean
            Get
                Return True
            End Get
        End Property

        Friend Function TryExecuteCore(ByVal dataModelService As Application.DataModelService) As Boolean
            ' The Model argument is read from the old row before the assignment replaces it.
            Me.m_Row = dataModelService.ExecuteCommand(Me.m_Row, Me.Model)

            'to be sure already existing actors are not inserted again!
            Dim qualifiedActorKeys As New List(Of ActorKey)(Me.Actors.Count)
            For Each actorKey As ActorKey In Me.Actors
                ' Only keys reported as removed are kept; with keys A and B where only A is
                ' present, undo re-adds just A.
                If Me.Row.ReferenceGeometry.RemoveActor(actorKey) Then
                    qualifiedActorKeys.Add(actorKey)
                End If
            Next

            ' When nothing was removed, no undo command is assigned and False is returned.
            If qualifiedActorKeys.Count <> 0 Then
                Me.m_SubCommand = New AddActorsToModelRow(Me.Row, qualifiedActorKeys)
                Return True
            End If

            Return False
        End Function

        Public Overrides ReadOnly Property Undo As CommandBase
            Get
                Return Me.m_SubCommand
            End Get
        End Property

        ''' <summary>
        ''' Stays Nothing until TryExecuteCore removes at least one actor.
        ''' </summary>
        Private m_SubCommand As AddActorsToModelRow
    End Class

End Namespace
