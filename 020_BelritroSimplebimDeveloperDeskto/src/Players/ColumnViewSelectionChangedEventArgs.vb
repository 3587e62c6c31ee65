' Describes a change to a column-view selection as the full current selection plus the views added
' and the views removed. ChangeType classifies the change from these three collections. A separate
' parameterless form reports Reset whatever the contents. Each property read wraps the stored
' collection in a new ColumnViewReadOnlyCollection.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView

Namespace Players

  Public Class ColumnViewSelectionChangedEventArgs
    Inherits EventArgs
#Region "Fields"

    Private _selection As ColumnViewCollection
    Private _added As ColumnViewCollection
    Private _removed As ColumnViewCollection

    Private _isReset As Boolean
#End Region

#Region "Properties"
    ''' <summary>
    ''' Checks run in a fixed order. Reset wins first. An empty selection is Clear even when views
    ''' were removed. Both lists non-empty gives AddRemove. For example, selection 3, added 1,
    ''' removed 0 yields Add, while selection 0 with removed 2 yields Clear.
    ''' </summary>
    Public ReadOnly Property ChangeType As SelectionChangeType
      Get
        If Not _isReset Then
          If _selection.Count = 0 Then
            Return SelectionChangeType.Clear
          ElseIf _added.Count > 0 And _removed.Count > 0 Then
            Return SelectionChangeType.AddRemove
          ElseIf _added.Count > 0 Then
            Return SelectionChangeType.Add
          ElseIf _removed.Count > 0 Then
            Return SelectionChangeType.Remove
          Else
            Return SelectionChangeType.None
          End If
        Else
          Return SelectionChangeType.Reset
        End If
      End Get
    End Property

    ''' <summary>
    ''' A new wrapper is built on every read, so two reads return different objects over the same
    ''' collection.
    ''' </summary>
    Public ReadOnly Property Selection As Belritro.Simplebim.Developer.Core.DataCube.DataModelView.ColumnViewReadOnlyCollection
      Get
        Return New ColumnViewReadOnlyCollection(Me._selection)
      End Get
    End Property

    Public ReadOnly Property Added As Belritro.Simplebim.Developer.Core.DataCube.DataModelView.ColumnViewReadOnlyCollection
      Get
        Return New ColumnViewReadOnlyCollection(Me._added)
      End Get
    End Property

    Public ReadOnly Property Removed As Belritro.Simplebim.Developer.Core.DataCube.DataModelView.ColumnViewReadOnlyCollection
      Get
        Return New ColumnViewReadOnlyCollection(Me._removed)
      End Get
    End Property
#End Region

#Region "Initialization"
    Friend Sub New(ByVal selection As ColumnViewCollection, ByVal added As ColumnViewCollection, ByVal removed As ColumnViewCollection)
      Me._isReset = False
      Me._added = added
      Me._removed = removed
      Me._selection = selection
    End Sub

    ''' <summary>
    ''' Marks a reset and fills all three lists with new empty collections, so Selection, Added and
    ''' Removed still have a collection to wrap.
    ''' </summary>
    Friend Sub New()
      Me._isReset = True
      Me._added = New ColumnViewCollection()
      Me._removed = New ColumnViewCollection()
      Me._selection = New ColumnViewCollection()
    End Sub
#End Region

  End Class

End Namespace
