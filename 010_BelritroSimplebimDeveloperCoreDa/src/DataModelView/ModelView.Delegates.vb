' Declares the delegate types that fix the handler signatures for the notifications a ModelView
' can publish. These notifications cover its configuration, its connected model, reloads, table,
' row and column views, row view groups, classifications, appearance overrides, reference geometry
' and cell values. Every delegate is a Sub taking the ModelView itself as its first argument, so
' handlers can read the view's state without casting from Object. The second argument is plain
' EventArgs or a dedicated type that describes one kind of change, and a few of those types are
' shared by two delegates.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModelView

    Partial Public MustInherit Class ModelView

#Region "Event delegates"

        ''' <summary>
        ''' This and the other Before delegates carry plain EventArgs, so handlers get no details of
        ''' the coming change and must read what they need from the view.
        ''' </summary>
        Public Delegate Sub BeforeConfigurationChangeEventHandler(source As ModelView, e As EventArgs)
        Public Delegate Sub BeforeConnectToDifferentModelEventHandler(source As ModelView, e As EventArgs)
        Public Delegate Sub BeforeModelReloadEventHandler(source As ModelView, e As EventArgs)
        Public Delegate Sub CellValueChangedEventHandler(sender As ModelView, e As CellValueChangeEventArgs)
        ''' <summary>
        ''' Column classification additions and removals share ColumnViewClassificationEventArgs, so
        ''' one handler method with this signature can be attached to both delegates; the row and
        ''' table classification pairs below are built the same way.
        ''' </summary>
        Public Delegate Sub ColumnClassificationAddedEventHandler(source As ModelView, e As ColumnViewClassificationEventArgs)
        Public Delegate Sub ColumnClassificationRemovedEventHandler(source As ModelView, e As ColumnViewClassificationEventArgs)
        Public Delegate Sub ColumnViewAddedEventHandler(sender As ModelView, e As ColumnViewAddedEventArgs)
        Public Delegate Sub ColumnViewConvertedEventHandler(sender As ModelView, e As ColumnViewConvertedEventArgs)
        Public Delegate Sub ColumnViewRemovedEventHandler(sender As ModelView, e As ColumnViewRemovedEventArgs)
        Public Delegate Sub ConfigurationChangedEventHandler(source As ModelView, e As EventArgs)
        Public Delegate Sub ConnectedToDifferentModelEventHandler(source As ModelView, e As EventArgs)
        Public Delegate Sub DisposedEventHandler(sender As ModelView, e As EventArgs)
        ''' <summary>
        ''' Unlike the Before delegates, this one passes ModelViewReloadEventArgs, so details of the
        ''' reload reach handlers through the argument rather than the view.
        ''' </summary>
        Public Delegate Sub ModelReloadedEventHandler(source As ModelView, e As ModelViewReloadEventArgs)
        Public Delegate Sub ModelViewChangedEventHandler(source As ModelView, e As ModelViewChangeEventArgs)
        ''' <summary>
        ''' Only plain EventArgs is passed here, so the changed geometry has to be read from the
        ''' view.
        ''' </summary>
        Public Delegate Sub ReferenceGeometryChangedEventHandler(source As ModelView, e As EventArgs)
        Public Delegate Sub RowClassificationAddedEventHandler(source As ModelView, e As RowViewClassificationEventArgs)
        Public Delegate Sub RowClassificationRemovedEventHandler(source As ModelView, e As RowViewClassificationEventArgs)
        Public Delegate Sub RowViewAddedEventHandler(sender As ModelView, e As RowViewAddedEventArgs)
        ''' <summary>
        ''' The 2D and 3D appearance overrides use separate delegates and argument types, so a
        ''' handler attached to one never receives changes to the other.
        ''' </summary>
        Public Delegate Sub RowViewAppearance2DOverrideChangedEventHandler(sender As ModelView, e As RowViewAppearance2DOverrideEventArgs)
        Public Delegate Sub RowViewAppearance3DOverrideChangedEventHandler(sender As ModelView, e As RowViewAppearance3DOverrideEventArgs)
        Public Delegate Sub RowViewGroupAddedEventHandler(sender As ModelView, e As RowViewGroupAddedEventArgs)
        Public Delegate Sub RowViewGroupClassificationChangedEventHandler(sender As ModelView, e As RowViewGroupClassificationChangedEventArgs)
        Public Delegate Sub RowViewGroupCollectRowsFromChildGroupsChangedEventHandler(sender As ModelView, e As RowViewGroupCollectRowsFromChildGroupsChangedEventArgs)
        ''' <summary>
        ''' Each row view group change has its own argument type, so a handler for one kind of group
        ''' change gets only that change's data.
        ''' </summary>
        Public Delegate Sub RowViewGroupFilteredInClearedEventHandler(sender As ModelView, e As RowViewGroupFilteredInClearedEventArgs)
        Public Delegate Sub RowViewGroupFilteredInStatusChangedEventHandler(sender As ModelView, e As RowViewGroupFilteredInStatusChangedEventArgs)
        Public Delegate Sub RowViewGroupNameChangedEventHandler(sender As ModelView, e As RowViewGroupNameChangedEventArgs)
        Public Delegate Sub RowViewGroupPropertyValueChangedEventHandler(sender As ModelView, e As RowViewGroupPropertyValueChangeEventArgs)
        Public Delegate Sub RowViewGroupRemovedEventHandler(sender As ModelView, e As RowViewGroupRemovedEventArgs)
        Public Delegate Sub RowViewGroupRowsChangedEventHandler(sender As ModelView, e As RowViewGroupRowsChangedEventArgs)
        Public Delegate Sub RowViewGroupRuleChangedEventHandler(sender As ModelView, e As RowViewGroupRuleChangedEventArgs)
        Public Delegate Sub RowViewGroupsClearedEventHandler(sender As ModelView, e As RowViewGroupsClearedEventArgs)
        Public Delegate Sub RowViewRemovedEventHandler(sender As ModelView, e As RowViewRemovedEventArgs)
        Public Delegate Sub TableClassificationAddedEventHandler(source As ModelView, e As TableViewClassificationEventArgs)
        Public Delegate Sub TableClassificationRemovedEventHandler(source As ModelView, e As TableViewClassificationEventArgs)
        Public Delegate Sub TableDefaultColumnChangedEventHandler(source As ModelView, e As TableViewDefaultColumnChangedEventArgs)
        Public Delegate Sub TableViewAddedEventHandler(source As ModelView, e As TableViewAddedEventArgs)
        ''' <summary>
        ''' Table view removal uses its own argument type, separate from TableViewAddedEventArgs, so
        ''' additions and removals need distinct handler signatures.
        ''' </summary>
        Public Delegate Sub TableViewRemovedEventHandler(source As ModelView, e As TableViewRemovedEventArgs)

#End Region

    End Class 'end partial class ModelView

End Namespace
