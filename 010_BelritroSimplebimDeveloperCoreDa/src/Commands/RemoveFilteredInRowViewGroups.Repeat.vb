' Removes a set of row view groups from a model view's filtered-in groups, with undo. The
' constructor keeps only the groups that report IsFilteredIn. Execute passes them through
' result.RemoveFilterInRowViewGroups, which replaces the stored set. It then removes each group
' from FilteredInGroups and builds the AddFilteredInRowViewGroups undo from that same set.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace Commands
  ''' <summary>
  ''' Remove the filteredIn <see cref="RowViewGroup"/>'s from the <see cref="DataModelView.ModelView"/>
  ''' </summary>
  ''' <remarks></remarks>
  Public Class RemoveFilteredInRowViewGroups
    Inherits ModelViewCommandBase

    Private _filteredInGroups As RowViewGroupCollection
    Private _modelView As DataModelView.ModelView
    Private _addFilteredInRowViewGroups As AddFilteredInRowViewGroups

    ''' <summary>
    ''' Creates a new RemoveFilteredInRowViewGroups command
    ''' </summary>
    ''' <param name="groups"></param>
    ''' <param name="modelView"></param>
    ''' <remarks></remarks>
    Public Sub New(groups As IEnumerable(Of RowViewGroup), modelView As DataModelView.ModelView)
      _filteredInGroups = New RowViewGroupCollection
      For Each g In groups
        ' Groups that are not filtered in are dropped here. If none remain, Execute returns False.
        If g.IsFilteredIn Then
          _filteredInGroups.Add(g)
        End If
      Next
      _modelView = modelView
    End Sub

    Public ReadOnly Property Groups As DataModelView.RowViewGroupReadOnlyCollection
      Get
        ' Callers get a read-only view, so they cannot change the set that Execute will process.
        Return _filteredInGroups.AsReadOnly
      End Get
    End Property

    Public Overrides ReadOnly Property ModelView As DataModelView.ModelView
      Get
        Return _modelView
      End Get
    End Property

    Friend Function Execute(result As CommandResult) As Boolean

      If _filteredInGroups.Count = 0 Then
        Return False
      End If

      ' The field is overwritten with the returned collection. The removal loop, the undo and
      ' Groups all use this set from now on.
      _filteredInGroups = result.RemoveFilterInRowViewGroups(_filteredInGroups, Me.ModelView)

      For Each g In _filteredInGroups
        Me.ModelView.FilteredInGroups.Remove(g)
      Next

      ' The undo is built from exactly the groups just removed, so running it restores them.
      _addFilteredInRowViewGroups = New AddFilteredInRowViewGroups(_filteredInGroups, Me.ModelView)

      Return True

    End Function

    Public Overrides ReadOnly Property IsUndoable As Boolean
      Get
        Return True
      End Get
    End Property

    Public Overrides ReadOnly Property Undo As CommandBase
      Get
        Return _addFilteredInRowViewGroups
      End Get
    End Property

  End Class

End Namespace
