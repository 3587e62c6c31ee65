' Removes a set of row view groups from a model view's in-scope groups as an undoable command. The
' constructor keeps its own copy of the given groups. Execute swaps that copy for the tracker's
' current instances, builds the undo command group before removing anything, and Undo returns that
' group.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Commands
    Public Class RemoveInScopeRowViewGroups
        Inherits ModelViewCommandBase
        ''' <summary>
        ''' This is the command's own copy of the groups, so later changes to the caller's sequence
        ''' do not change what is removed. Execute replaces it with the tracker's current groups.
        ''' </summary>
        Private _groups As RowViewGroupCollection
        Private _modelView As ModelView
        Private _cmdGroup As ModelViewCommandGroup

        Public Sub New(ByVal groups As IEnumerable(Of RowViewGroup), ByVal modelView As ModelView)
            MyBase.New()
            _groups = New RowViewGroupCollection()
            For Each group In groups
                _groups.Add(group)
            Next
            _modelView = modelView
        End Sub


        Public ReadOnly Property Groups As RowViewGroupReadOnlyCollection
            Get
                Return _groups.AsReadOnly
            End Get
        End Property

        Public Overrides ReadOnly Property ModelView As ModelView
            Get
                Return _modelView
            End Get
        End Property

        Friend Function Execute(ByVal rowGroupTracker As RowGroupTracker) As Boolean
            ' Resolves the stored groups to the tracker's current ones, so the undo commands and
            ' the removal loop below act on the same instances.
            _groups = rowGroupTracker.GetCurrentGroups(_groups, ModelView)

            ' The undo group is built before the removal loop runs. Undo returns Nothing until
            ' Execute has run at least once.
            Me._cmdGroup = New ModelViewCommandGroup(Me)
            Me._cmdGroup.Commands.Add(New AddInScopeRowViewGroups(_groups.ModelGroups, ModelView))

            'check if some of the removed groups are filtered in
            Dim filteredInGroups As RowViewGroupCollection = New RowViewGroupCollection() 'we need to apply filter again if some of the removed groups are filtered in
            For Each group In _groups
                If group.IsFilteredIn Then
                    filteredInGroups.Add(group)
                End If
            Next
            If (filteredInGroups.Count > 0) Then
                Me._cmdGroup.Commands.Add(New AddFilteredInRowViewGroups(filteredInGroups, ModelView))
            End If

            'remove modelview groups from inscope
            'this will be for all groups in modelView groups tree
            For Each viewgroup As RowViewGroup In _groups
                ModelView.InScopeGroups.Remove(viewgroup)
            Next

            Return True
        End Function
        Public Overrides ReadOnly Property IsUndoable As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property Undo As CommandBase
            Get
                Return _cmdGroup
            End Get
        End Property
    End Class
End Namespace
