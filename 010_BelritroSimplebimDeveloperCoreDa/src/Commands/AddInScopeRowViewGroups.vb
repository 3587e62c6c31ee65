' Adds a set of row groups to a model view's in-scope groups as an undoable command. The
' constructor copies the given groups into the command's own collection. Execute first swaps them
' for the tracker's current groups in the view's model, then adds each one to InScopeGroups and
' gathers the row view groups that come back. Only when at least one was gathered does it build
' the inverse RemoveInScopeRowViewGroups from exactly those row view groups.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView

Namespace Commands
    Public Class AddInScopeRowViewGroups
        Inherits ModelViewCommandBase

#Region " Constructor "
        Public Sub New(groups As IEnumerable(Of RowGroupBase), modelView As ModelView)
            ' The caller's sequence is enumerated once, here; later changes to it do not alter
            ' m_Groups.
            For Each group In groups
                m_Groups.Add(group)
            Next

            m_ModelView = modelView
        End Sub
#End Region

#Region " Fields "
        Private m_Groups As New RowGroupCollection

        Private m_ModelView As ModelView

        Private m_Undo As RemoveInScopeRowViewGroups
#End Region

#Region " Properties "
        Public ReadOnly Property Groups As RowGroupReadOnlyCollection
            Get
                Return m_Groups.AsReadonly
            End Get
        End Property

        Public Overrides ReadOnly Property ModelView As DataModelView.ModelView
            Get
                Return m_ModelView
            End Get
        End Property
#End Region

#Region " Methods "
        Friend Function Execute(ByVal rowGroupTracker As RowGroupTracker) As Boolean
            ' Keeps the tracker's replacements, so Groups reports the set actually used.
            m_Groups = rowGroupTracker.GetCurrentGroups(m_Groups, m_ModelView.Model)

            Dim rowViewGroupsToAddInScope As New RowViewGroupCollection
            For Each Group In m_Groups
                ' InScopeGroups.Add returns the row view group it holds for this group, which is
                ' what the undo must later remove.
                Dim RowViewGroup = ModelView.InScopeGroups.Add(Group)
                rowViewGroupsToAddInScope.Add(RowViewGroup)
            Next

            ' The count is used as a Boolean: any nonzero value is True, so an empty group set
            ' returns False and leaves m_Undo as Nothing.
            If rowViewGroupsToAddInScope.Count Then
                m_Undo = New RemoveInScopeRowViewGroups(rowViewGroupsToAddInScope, ModelView)
                Return True
            Else
                Return False
            End If
        End Function

        Public Overrides ReadOnly Property IsUndoable As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Nothing until Execute has added a group.
        ''' </summary>
        Public Overrides ReadOnly Property Undo As CommandBase
            Get
                Return m_Undo
            End Get
        End Property
#End Region

    End Class
End Namespace
