' Adds row view groups to a model view's filtered-in set as an undoable command. Execute passes
' the captured groups through the cube command's GetGroups for this view. It then adds each one
' and records only the groups the set accepted as new. Those groups are handed to
' RemoveFilteredInRowViewGroups as the undo command.
Option Strict On
Option Explicit On
Option Infer Off

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView


Namespace Commands
Public Class AddFilteredInRowViewGroups : Inherits ModelViewCommandBase

    ''' <summary>
    ''' Copied from the constructor's sequence, then replaced in Execute by the collection GetGroups
    ''' returns.
    ''' </summary>
    Private mGroups As RowViewGroupCollection
    Private mModelView As ModelView

    Private mUndo As RemoveFilteredInRowViewGroups

    Public Sub New(ByVal groups As IEnumerable(Of RowViewGroup),
                   ByVal modelView As ModelView)
        mGroups = New RowViewGroupCollection()
        For Each group As RowViewGroup In groups
            mGroups.Add(group)
        Next
        mModelView = modelView
    End Sub

    Public ReadOnly Property Groups() As RowViewGroupReadOnlyCollection
        Get
            Return mGroups.AsReadOnly()
        End Get
    End Property

    Public Overrides ReadOnly Property ModelView() As DataModelView.ModelView
        Get
            Return mModelView
        End Get
    End Property

    Friend Function Execute(cmd As ModelViewCommands.CubeCommand) As Boolean

        ' With no groups, Execute stops before calling GetGroups, and the undo command stays
        ' Nothing.
        If mGroups.Count = 0 Then Return False

        mGroups = cmd.GetGroups(mGroups, ModelView)

        Dim target As RowViewGroupCollection = New RowViewGroupCollection
        For Each g As RowViewGroup In mGroups
            ' A True result counts as newly added, so groups already filtered in are left out of
            ' the undo target.
            If ModelView.FilteredInGroups.Add(g) Then
                target.Add(g)
            End If
        Next

        ' Nothing changed, so no undo command is built.
        If target.Count = 0 Then Return False

        ' Set the undo command
        mUndo = New RemoveFilteredInRowViewGroups(target, ModelView)

        Return True
    End Function

    Public Overrides ReadOnly Property IsUndoable() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Nothing unless Execute has returned True.
    ''' </summary>
    Public Overrides ReadOnly Property Undo() As CommandBase
        Get
            Return mUndo
        End Get
    End Property
End Class

End Namespace
