' Forwards a row group's collect-rows-from-child-groups change as a RowViewGroup event of this
' model view.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace DataModelView

Partial Public MustInherit Class ModelView
    Implements IDisposable, IWithAppearance3D, IWithAppearance2D, IComparable(Of ModelView)

    Private _attachingModelArgs As ModelViewChangeEventArgs

    Friend Sub NotifyRowGroupCollectRowsFromChildGroupsChanged(e As RowGroupRowsChangedEventArgsBase)
        ' While events are suspended, the notification is dropped here rather than deferred.
        If Not IsSuspendedEvents Then
            Dim group As RowViewGroup = Nothing
            ' Groups outside InScopeGroups are ignored; the lookup also maps e.Group to this
            ' view's RowViewGroup, which the event carries.
            If Me.InScopeGroups.TryGetGroup(e.Group, group) Then
                Dim args As RowViewGroupCollectRowsFromChildGroupsChangedEventArgs = New RowViewGroupCollectRowsFromChildGroupsChangedEventArgs(group)
                RaiseEvent RowViewGroupCollectRowsFromChildGroupsChanged(Me, args)
            End If
        End If


    End Sub


End Class
End Namespace
