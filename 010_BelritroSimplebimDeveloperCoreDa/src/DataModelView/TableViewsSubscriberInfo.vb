Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModelView

    ''' <summary>
    ''' Written for the build from its callers (ModelView.ReloadModel fills it, TableViewReloadResult
    ''' reads it): the rows of one table view that a reload added to, kept in or dropped from scope.
    ''' </summary>
    Friend NotInheritable Class TableViewsSubscriberInfo

        Friend Sub New(tableKey As TableKey)
            Me.TableKey = tableKey
        End Sub

        Friend ReadOnly Property TableKey As TableKey
        Friend ReadOnly Property AddedRows As New List(Of RowKey)
        Friend ReadOnly Property RemainingRows As New List(Of RowKey)
        Friend ReadOnly Property OmittedRows As New List(Of RowKey)

    End Class

End Namespace
