' Holds a row, a copy of the given actor keys and the row's model, all taken at construction. The
' command reports itself as undoable and exposes a RemoveActorsFromRow field as its undo.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Namespace Commands

    Public Class AddActorsToRow
        Inherits ModelDataCommandBase

        Private _Row As Row
        Private _ActorKeys As List(Of ActorKey)
        Private _Model As Model

        Sub New(row As Row, actors As IEnumerable(Of ActorKey))
            _Row = row
            ' Copying into a new list means later changes to the caller's sequence do not reach
            ' the command.
            _ActorKeys = New List(Of ActorKey)(actors)
            ' The model is fixed at construction, so Model does not follow the row afterwards.
            _Model = _Row.Model
        End Sub

        Public ReadOnly Property Row As Row
            Get
                Return _Row
            End Get
        End Property

        Friend Function Execute(rowTracker As RowTracker) As Boolean

        End Function

        Public Overrides ReadOnly Property IsUndoable As Boolean
            Get
                Return True
            End Get
        End Property
        Public Overrides ReadOnly Property Model As Model
            Get
                Return _Model
            End Get
        End Property
        Public Overrides ReadOnly Property Undo As CommandBase
            Get
                Return _Undo
            End Get
        End Property
        Private _Undo As RemoveActorsFromRow
    End Class

End Namespace
