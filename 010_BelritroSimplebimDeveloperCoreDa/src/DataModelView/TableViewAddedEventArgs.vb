' Event data holding the added table view and the filtered-in flag passed by the raising code.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Namespace DataModelView
  Public Class TableViewAddedEventArgs
    Inherits EventArgs

    Friend Sub New(tv As TableView, isFilteredIn As Boolean)

      _tableView = tv
      _isFilteredIn = isFilteredIn
    End Sub

    Private _tableView As TableView
    Private _isFilteredIn As Boolean

    Public ReadOnly Property TableView As TableView
      Get
        Return _tableView
      End Get
    End Property
    ''' <summary>
    ''' Read through the stored view on each call, so it returns that view's current Key.
    ''' </summary>
    Public ReadOnly Property TableKey As TableKey
      Get
        Return _tableView.Key
      End Get
    End Property
    Public ReadOnly Property IsFilteredIn As Boolean
      Get
        Return _isFilteredIn
      End Get
    End Property
  End Class
End Namespace
