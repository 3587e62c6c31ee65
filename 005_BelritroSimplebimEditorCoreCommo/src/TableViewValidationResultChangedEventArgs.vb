Imports Belritro.Simplebim.Developer.Core.DataCube

''' <summary>
''' Class TableViewValidationResultChangedEventArgs
''' </summary>
Public Class TableViewValidationResultChangedEventArgs
  Inherits EventArgs

  ''' <summary>
  ''' Identifies only which table's validation result changed; the event carries no result itself.
  ''' </summary>
  Private _tableView As DataModelView.TableView

  Friend Sub New(tableView As DataModelView.TableView)
    _tableView = tableView
  End Sub

  ''' <summary>
  ''' Get the TableView for which the event was raised
  ''' </summary>
  Public ReadOnly Property TableView As DataModelView.TableView
    Get
      Return _tableView
    End Get
  End Property

End Class
