' Records the commands that would rebuild a row group, then removes it from the model. The
' batch-facing Apply resolves the group through the batch, creates this command's undo group, and
' walks the group and its descendants in pre-order. For each group, Add records a re-add command
' chosen by group type, view-group restores for each model view, and property and value commands,
' while the private Apply recursion descends into children. Each parent's commands therefore
' precede its children's in the undo list.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Properties

Namespace Commands

    ''' <summary>
    ''' Removing a row group records the commands needed to re-add it:
    ''' the group and its child groups, their row view groups,
    ''' their properties and property values.
    ''' </summary>
    Public Class RemoveRowGroup
        Inherits ModelDataCommandBase

        Private _group As RowGroupBase
        Private _model As Model
        Private _undo As ModelCommandGroup

        Public ReadOnly Property Group As RowGroupBase
            Get
                Return _group
            End Get
        End Property

        Public Overrides ReadOnly Property IsUndoable As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property Model As Model
            Get
                Return _model
            End Get
        End Property

        Public Overrides ReadOnly Property Undo As CommandBase
            Get
                Return _undo
            End Get
        End Property

        Friend Function Apply(batch As Common.BatchCommandGroup) As Boolean

            ' The group is replaced by whatever the batch returns for it, so every later step and
            ' the removal key use that instance.
            _group = batch.GetNewGroup(_group, Model)

            ' A fresh undo group is created per call, and Undo returns it, so a second call
            ' discards commands recorded earlier.
            _undo = New ModelCommandGroup(Me)

            Add(Group)
            Apply(Group)
            ' Removal happens only after all descendants have been recorded, so the commands
            ' capture state from before removal; its Boolean result becomes Apply's result.
            Return Model.Groups.Remove(_group.Key)

        End Function

        Private Sub Add(g As RowGroupBase)

            ' A group type not listed here records no re-add command but still gets view and
            ' property commands.
            Select Case g.GroupType
                Case Is = RowGroupType.Container

                    _undo.Commands.Add(New AddRowGroup(g.GetIndex(), g.Name, g.Classification, g.ParentGroup, g.Model))
                    Exit Select
                Case Is = RowGroupType.Manual

                    _undo.Commands.Add(New AddRowGroup(g.GetIndex(), g.Name, g.Classification, CType(g, ManualRowGroup).LocalRows.Clone(), g.ParentGroup, Model))
                    Exit Select
                Case Is = RowGroupType.RuleBased

                    _undo.Commands.Add(New AddRowGroup(g.GetIndex(), g.Name, g.Classification, CType(g, RuleBasedRowGroup).Rules, g.ParentGroup, Model))
                    Exit Select
                Case Is = RowGroupType.Ungrouped

                    _undo.Commands.Add(New AddRowUngrouped(g.GetIndex(), g.Name, g.ParentGroup))
                    Exit Select
            End Select

            'restore row view groups in every model view
            Dim mv As DataModelView.ModelView
            Dim rvg As DataModelView.RowViewGroup = Nothing

            For Each mv In Model.ModelViews

                ' The in-scope command is built from the group itself, while the filtered-in
                ' command uses the row view group found in that view.
                If mv.InScopeGroups.TryGetGroup(g, rvg) Then

                    _undo.Commands.Add(New AddInScopeRowViewGroups(g, mv))

                End If

                If mv.FilteredInGroups.TryGetGroup(g, rvg) Then

                    _undo.Commands.Add(New AddFilteredInRowViewGroups(rvg, mv))

                End If

            Next

            'restore group properties and their values
            For Each rgp As RowGroupProperty In g.GroupProperties

                ' Only properties not reported as inherited get an add command, but any property
                ' with a value gets a set command, inherited or not.
                If Not g.GroupProperties.IsInherited(rgp) Then

                    _undo.Commands.Add(New AddPropertyToRowGroup(g, rgp.Definition))

                End If

                If rgp.HasValue() Then

                    _undo.Commands.Add(New SetRowGroupPropertyValue(g, rgp.Definition.Identity(), rgp.Value))

                End If

            Next

        End Sub

        ''' <summary>
        ''' restore all child groups of g
        ''' </summary>
        Private Sub Apply(g As RowGroupBase)

            ' Leaf groups end the recursion; a group with children A and B, where A has child C,
            ' records in the order A, C, B.
            If Not g.HasChildGroups Then Exit Sub

            Dim cg As RowGroupBase
            For Each cg In g.ChildGroups

                Add(cg)
                Apply(cg)

            Next

        End Sub

    End Class


End Namespace
