' Adds actor keys to a row's reference geometry and records only the keys that were actually
' accepted, so that its undo command removes exactly those. Both constructors copy the incoming
' actors or keys into a private list, so later changes to the caller's sequence do not change the
' command. Execute first re-resolves the row through a RowTracker, then offers each key to the
' row. It builds a RemoveActorsFromModelRow as its undo only when at least one key was added.
Imports System.Collections.ObjectModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Namespace Commands

    ''' <summary>
    ''' Add <see cref="Actor3D"/> to row and add row to <see cref="Actor3D"/>.
    ''' </summary>
    Public Class AddActorsToModelRow
        Inherits ModelDataCommandBase

        Private _Row As Row
        Private _Table As Table

        Private _ActorKeys As List(Of ActorKey)

        Sub New(row As Row, items As IEnumerable(Of Actor3D))
            _Row = row
            ' The table is captured once here, and Model is always read through it, even after
            ' Execute replaces the row.
            _Table = _Row.Table
            _ActorKeys = New List(Of ActorKey)
            For Each item In items
                _ActorKeys.Add(item.Key)
            Next
        End Sub
        Sub New(row As Row, items As IEnumerable(Of ActorKey))
            _Row = row
            _Table = _Row.Table
            _ActorKeys = New List(Of ActorKey)
            For Each item In items
                _ActorKeys.Add(item)
            Next
        End Sub
        Public Overrides ReadOnly Property Model As Model
            Get
                Return _Table.Model
            End Get
        End Property
        Public ReadOnly Property Row As Row
            Get
                Return _Row
            End Get
        End Property
        Public ReadOnly Property Table As Table
            Get
                Return _Table
            End Get
        End Property
        Public ReadOnly Property ActorKeys As ReadOnlyCollection(Of ActorKey)
            Get
                Return _ActorKeys.AsReadOnly
            End Get
        End Property

        Friend Function Execute(rowTracker As RowTracker) As Boolean
            ' The stored row may be out of date, so it is swapped for the current one before any
            ' actor is added; Row and the undo then use that current row.
            _Row = rowTracker.GetCurrentRow(_Row, Me.Model)

            Dim allowed_actors As List(Of ActorKey)

            allowed_actors = New List(Of ActorKey)(_ActorKeys.Count)
            For Each key In _ActorKeys
                ' Keys for which AddActor returns False are left out of the undo, so undoing
                ' cannot remove an actor this command did not add.
                If _Row.ReferenceGeometry.AddActor(key) Then
                    allowed_actors.Add(key)
                End If
            Next

            ' Count is used as a Boolean, so any nonzero count is True. For example, with 3 keys
            ' of which 1 is accepted, the count is 1, so an undo holding that single key is built
            ' and True is returned. With 0 accepted, False is returned and _Undo is not touched.
            If allowed_actors.Count Then
                _Undo = New RemoveActorsFromModelRow(Me.Row, allowed_actors)
                Return True
            End If

            Return False
        End Function

        Public Overrides ReadOnly Property IsUndoable As Boolean
            Get
                Return True
            End Get
        End Property
        Public Overrides ReadOnly Property Undo As CommandBase
            Get
                Return _Undo
            End Get
        End Property
        Private _Undo As RemoveActorsFromModelRow
    End Class

End Namespace
