' Data command that replaces the rule of a rule-based row group and builds its own inverse. The
' constructor stores the target group, the new rule and the group's model. Execute takes a
' RowGroupTracker, resolves the current group, saves the old rule in a reverse SetRowGroupRule,
' and then assigns the new rule. Undo stays Nothing until an Execute succeeds.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query

Namespace Commands
Partial Public Class SetRowGroupRule : Inherits ModelDataCommandBase

    Public ReadOnly Property Group As RowGroupBase

        Get

            Return Me.m_Group

        End Get
    End Property

    Private m_Group As RuleBasedRowGroup

    Public ReadOnly Property Rule As ModelRowQueryBase

        Get

            Return Me.m_Rule

        End Get
    End Property

    Private m_Rule As ModelRowQueryBase

    Public Sub New(group As RuleBasedRowGroup, rule As ModelRowQueryBase)
        Me.m_Group = group
        Me.m_Rule = rule
        ' The model is read from the group here, so group must not be Nothing.
        Me.m_Model = group.Model
    End Sub

    Friend Function Execute(ByVal rowGroupTracker As RowGroupTracker) As Boolean

        ' The group is resolved through the tracker for this model, and the result replaces
        ' m_Group below, so later undo and redo act on that instance.
        Dim group As RowGroupBase = rowGroupTracker.GetCurrentGroup(Me.m_Group, Me.Model)

        If Not TypeOf group Is RuleBasedRowGroup Then

            ' If the resolved group is Nothing or not rule-based, the rule and Undo are left
            ' unchanged.
            Return False

        End If

        Me.m_Group = DirectCast(group, RuleBasedRowGroup)

        ' A clone of the current rule is taken before it is replaced, so the reverse command holds
        ' its own copy.
        Dim oldRule As ModelRowQueryBase = Me.m_Group.Rule.Clone()

        ' The inverse targets the same group with the old rule. Running it restores that rule and
        ' in turn builds a redo.
        Me.m_Undo = New SetRowGroupRule(Me.m_Group, oldRule)

        Me.m_Group.Rule = Me.m_Rule

        Return True

    End Function

    Public Overrides ReadOnly Property IsUndoable As Boolean

        Get

            Return True

        End Get
    End Property

    Public Overrides ReadOnly Property Model As Model

        Get

            Return Me.m_Model

        End Get
    End Property

    Private m_Model As Model

    Public Overrides ReadOnly Property Undo As CommandBase

        Get

            Return Me.m_Undo

        End Get
    End Property
    Private m_Undo As SetRowGroupRule

End Class
End Namespace
