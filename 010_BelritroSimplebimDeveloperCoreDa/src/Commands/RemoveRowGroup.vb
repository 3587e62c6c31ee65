' Removes a row group from a data model and builds an undo command group that can recreate it.
' Execute first asks the tracker for the current group, then records re-add commands for that
' group and each of its descendants, along with view scope and filter membership and property
' values. Only after that does it remove the group by key. The undo group is filled only when
' Execute runs, so reading Undo before then returns Nothing.
Option Explicit On
Option Strict On
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView

Namespace Commands
Public Class RemoveRowGroup
    Inherits ModelDataCommandBase

    Public ReadOnly Property Group As DataModel.RowGroupBase

    Public Overrides ReadOnly Property Model As DataModel.Model

    Private _undo As ModelCommandGroup

    Public Sub New(group As DataModel.RowGroupBase, model As DataModel.Model)
        MyBase.New()
        _Model = model
        _Group = group
    End Sub

    Public Overrides ReadOnly Property IsUndoable() As Boolean
        Get
            Return True
        End Get
    End Property

    Friend Function Execute(rowGroupTracker As RowGroupTracker) As Boolean
        ' Replaces the stored group with the tracker's current group for this model, so the
        ' captured state and the removed key both come from that instance.
        _Group = rowGroupTracker.GetCurrentGroup(Group, Model)

        _undo = New ModelCommandGroup(Me)

        ' Recording the group before its descendants puts each parent's re-add command ahead of
        ' its children's commands in the undo list.
        RestoreInitialValues(Group)
        RestoreInitialValuesRecursively(Group)

        ' The command's result is the result of removing the key, and the undo list is already
        ' built even if this returns False.
        Return Model.Groups.Remove(Group.Key)

    End Function

    Private Sub RestoreInitialValuesRecursively(ByVal group As DataModel.RowGroupBase)
        If Not group.HasChildGroups Then Exit Sub

        ' Walks the tree depth-first, so a group A with child B, which has child C, is recorded in
        ' the order A, B, C.
        For Each child In group.ChildGroups
            RestoreInitialValues(child)
            RestoreInitialValuesRecursively(child)
        Next
    End Sub

    Private Sub RestoreInitialValues(ByVal group As DataModel.RowGroupBase)

        ' helper to do undo. (Add new commands to restore the inital values of the original object.)
        Dim groupType = group.GroupType
        ' A group type not listed here gets no re-add command, but it still gets view and property
        ' commands below.
        Select Case groupType
            Case DataModel.RowGroupType.Container
                _undo.Commands.Add(New AddRowGroup(group.KeyValue, group.Name, group.Classification, group.ParentGroup, group.Model))
            Case DataModel.RowGroupType.Ungrouped
                _undo.Commands.Add(New AddRowUngrouped(group.KeyValue,
                        group.Name, group.ParentGroup))
            Case DataModel.RowGroupType.RuleBased
                _undo.Commands.Add(
                    New AddRowGroup(group.KeyValue, group.Name,
                        group.Classification,
                        CType(group, DataModel.RuleBasedRowGroup).Rules,
                        group.ParentGroup,
                        Model))
            Case DataModel.RowGroupType.Manual
                _undo.Commands.Add(New AddRowGroup(group.KeyValue,
                        group.Name,
                        group.Classification,
                        CType(group, DataModel.ManualRowGroup).LocalRows.Clone,
                        group.ParentGroup, Model))
        End Select

        Dim vg As DataModelView.RowViewGroup = Nothing

        For Each vg_i In Model.ModelViews
            ' Scope and filter membership are checked separately for each view, so one group can
            ' get both commands.
            If vg_i.InScopeGroups.TryGetGroup(group, vg) Then
                _undo.Commands.Add(New AddInScopeRowViewGroups({group}, vg_i))
            End If
            If vg_i.FilteredInGroups.TryGetGroup(group, vg) Then
                _undo.Commands.Add(New AddFilteredInRowViewGroups({vg}, vg_i))
            End If
        Next

        For Each prp In group.GroupProperties
            ' Only properties added directly to this group are re-added, while a value is restored
            ' for any property that has one.
            If Not group.GroupProperties.IsInherited(prp) Then
                _undo.Commands.Add(New AddPropertyToRowGroup(group, prp.Definition))
            End If
            If prp.HasValue Then _undo.Commands.Add(New SetRowGroupPropertyValue(group, prp.Definition.Identity, prp.Value))
        Next

    End Sub

    Public Overrides ReadOnly Property Undo As CommandBase
        Get
            Return _undo
        End Get
    End Property

End Class
End Namespace
