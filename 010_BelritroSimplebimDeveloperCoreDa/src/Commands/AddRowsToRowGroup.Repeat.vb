Imports Belritro.simplebim.Developer.Core.DataCube.Query
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel

Namespace Commands
    ''' <summary>
    ''' Represents Add <see cref="Row">Rows</see> To <see cref="RowGroupBase">RowGroup</see> Command.
    ''' </summary>
    Public Class AddRowsToRowGroup
        Inherits ModelDataCommandBase

#Region "Private fields"
        Private _group As ManualRowGroup
        Private _rows As RowCollection
        Private _model As Model
        '------------------------------
        Private _undo As ModelCommandGroup
#End Region

#Region "Constructors"
        ''' <summary>
        ''' Initializes a new instance of the <see cref="AddRowsToRowGroup" /> class.
        ''' </summary>
        ''' <param name="group">The <see cref="ManualRowGroup">Row Group</see> to add the <see cref="Row">Rows</see> into.</param>
        ''' <param name="rows">The Collection of <see cref="Row">Rows</see> to add into the <see cref="ManualRowGroup">Row Group</see>.</param>
        Public Sub New(group As ManualRowGroup, rows As IEnumerable(Of Row))
            ' The group must not be Nothing, because its model is read here at construction.
            Me._group = group
            '========================
            'GET
            Me._model = Me._group.Model

            Me._rows = New RowCollection(rows)

        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        '''  Returns <see cref="ManualRowGroup">RowGroup</see> to have been added <see cref="Row">Rows</see> to.
        ''' </summary>
        Public ReadOnly Property Group As ManualRowGroup
            Get
                Return Me._group
            End Get
        End Property

        ''' <summary>
        '''  Returns Collection of <see cref="Row">Rows</see> to have been added to <see cref="RowGroupBase">RowGroup</see>.
        ''' </summary>
        Public ReadOnly Property Rows As RowReadOnlyCollection
            Get
                Return Me._rows.AsReadOnly
            End Get
        End Property

        ''' <summary>
        ''' See <see cref="CommandBase.IsUndoable">Correspondent member of Command</see> for more details
        ''' </summary>
        Public Overrides ReadOnly Property IsUndoable() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' See <see cref="ModelDataCommandBase.Model">Correspondent member of Command</see> for more details
        ''' </summary>
        Public Overrides ReadOnly Property Model As Model
            Get
                Return Me._model
            End Get
        End Property
        ''' <summary>
        ''' See <see cref="CommandBase.Undo">Correspondent member of Command</see> for more details
        ''' </summary>
        Public Overrides ReadOnly Property Undo() As CommandBase
            Get
                Return Me._undo
            End Get
        End Property
#End Region

#Region "Methods"

        ''' <summary>
        ''' Adds <see cref="Row">Rows</see> into the <see cref="ManualRowGroup">RowGroup</see>
        ''' </summary>
        ''' <returns>Boolean value depending on the succesfull transaction</returns>
        Friend Function Execute(ByVal CommandHandler As ModelCommandHandler, Hashset As Commands.Hashset) As Boolean

            'GET ROWGROUP AT NEW MODEL
            Me._group = DirectCast(CommandHandler.GetSameModelInstance(Me._group, Me.Model), ManualRowGroup)
            '------------------------------------------------------------------
            'GET ROWS AT NEW MODEL
            Me._rows = DirectCast(Me.GetSameModelRows(Me._rows, Hashset, Me.Model), RowCollection)
            '------------------------------------------------------------------
            'CHECK & ADD ROWS (MOVE ROWS)
            Dim removedRows As New RowGroupsRemovedRows
            ' MoveRows returns the rows it actually added. It fills removedRows with one entry per
            ' group that lost rows: the Key is that group and the Value is the rows taken from it.
            Dim AddedRows As RowReadOnlyCollection = Me._group.MoveRows(Me._rows, removedRows)
            ' By this point _group and _rows have already been replaced by their resolved
            ' instances. If no row is added, the method returns False and _undo keeps its previous
            ' value.
            If AddedRows.Count = 0 Then Return False
            '------------------------------------------------------------------
            'PREPARE UNDO
            Me._undo = New ModelCommandGroup(Me)
            ' The undo removes only the rows MoveRows reported as added, not every requested row.
            Me._undo.Commands.Add(New RemoveRowsFromRowGroup(Me._group, AddedRows))
            '------------------------------------------------------------------
            ' UNDO REMOVE ROWS FROM OTHER GROUPS
            Dim OtherGroup As ManualRowGroup
            For Each RemovedRow In removedRows
                ' Only former groups that are ManualRowGroup get a re-add entry in the undo. Rows
                ' taken from any other kind of group are not returned to it by this undo.
                If TypeOf RemovedRow.Key Is ManualRowGroup Then
                    OtherGroup = DirectCast(RemovedRow.Key, ManualRowGroup)
                    ' Each re-add is itself an AddRowsToRowGroup, so when it runs it resolves its
                    ' group and rows against the model again.
                    Me._undo.Commands.Add(New AddRowsToRowGroup(OtherGroup, RemovedRow.Value))
                End If
            Next
            Return True
        End Function
#End Region

    End Class
End Namespace
