' Command that adds a set of row groups to a model view's in-scope groups and, once executed,
' supplies a removal command as its undo. The constructor only copies the given groups into the
' command's own collection. ExecuteLocal must run before Undo returns anything, because the undo
' command is built from the view groups that execution produces.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Namespace Commands
    Public Class AddInScopeRowViewGroups
        Inherits Core.DataCube.Commands.ModelViewCommandBase

        Private m_groups As Core.DataCube.DataModel.RowGroupCollection
        Private m_modelView As ModelView
        Private m_undoCommand As RemoveInScopeRowViewGroups

        Public Sub New(groups As IEnumerable(Of DataModel.RowGroupBase), modelView As ModelView)
            m_groups = New Core.DataCube.DataModel.RowGroupCollection
            For Each group As Core.DataCube.DataModel.RowGroupBase In groups
                Me.m_groups.Add(group)
            Next
            m_modelView = modelView

        End Sub

        Public ReadOnly Property Groups As DataModel.RowGroupReadOnlyCollection
            Get
                Return Me.m_groups.AsReadOnly()
            End Get
        End Property

        Public Overrides ReadOnly Property ModelView As DataModelView.ModelView
            Get
                Return m_modelView
            End Get
        End Property

        Friend Function ExecuteLocal(context As CommandExecutionContext) As Boolean
            ' The stored groups are replaced by what the context resolves against the view's
            ' model, so Groups reports the resolved set from this point on.
            Me.m_groups = context.ResolveGroups(Me.m_groups, m_modelView.Model)

            Dim viewGroups As New DataModelView.RowViewGroupCollection
            For Each group As Core.DataCube.DataModel.RowGroupBase In Me.m_groups
                Dim viewGroup As DataModelView.RowViewGroup = Me.ModelView.InScopeGroups.Add(group)
                viewGroups.Add(viewGroup)
            Next

            ' Nothing was added, as with an empty group list, so no undo command is created and
            ' False tells the caller the command had no effect.
            If viewGroups.Count = 0 Then
                Return False
            End If

            m_undoCommand = New RemoveInScopeRowViewGroups(viewGroups, Me.ModelView)
            Return True
        End Function

        Public Overrides ReadOnly Property IsUndoable As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property Undo As CommandBase
            Get
                Return m_undoCommand
            End Get
        End Property


    End Class

End Namespace
