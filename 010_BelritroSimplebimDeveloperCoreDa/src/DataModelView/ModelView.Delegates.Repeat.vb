' Declares the handler signatures for notifications from a ModelView: reloads, configuration and
' model changes, classification changes, table, column and row views being added or removed, row
' view groups, and 3D appearance overrides. Every delegate takes the ModelView itself as its first
' argument, so one handler can serve several views and tell which one called it. Because that
' parameter is typed ModelView rather than Object, VB's relaxed delegate conversion still lets a
' method with a wider (Object, EventArgs) signature be bound through AddressOf.
Namespace DataModelView

    Partial Public MustInherit Class ModelView

#Region "Delegates"

        ''' <summary>
        ''' Unlike the plain EventArgs delegates below, this handler receives a
        ''' ModelViewReloadEventArgs.
        ''' </summary>
        Public Delegate Sub ModelReloadedEventHandler(source As ModelView, e As ModelViewReloadEventArgs)

        Public Delegate Sub ModelViewChangedEventHandler(source As ModelView, e As ModelViewChangeEventArgs)

        ''' <summary>
        ''' Carries plain EventArgs, so the handler learns only which ModelView is involved and gets
        ''' no further data.
        ''' </summary>
        Public Delegate Sub BeforeModelReloadEventHandler(source As ModelView, e As EventArgs)

        Public Delegate Sub ReferenceGeometryChangedEventHandler(source As ModelView, e As EventArgs)

        ''' <summary>
        ''' Paired by name with ConfigurationChangedEventHandler; both use plain EventArgs, so any
        ''' state a handler needs must be read from the source view.
        ''' </summary>
        Public Delegate Sub BeforeConfigurationChangeEventHandler(source As ModelView,
                                                                      e As EventArgs)

        Public Delegate Sub ConfigurationChangedEventHandler(source As ModelView,
                                                                 e As EventArgs)

        Public Delegate Sub BeforeConnectToDifferentModelEventHandler(source As ModelView,
                                                                      e As EventArgs)

        Public Delegate Sub ConnectedToDifferentModelEventHandler(source As ModelView,
                                                                 e As EventArgs)

        ''' <summary>
        ''' The added and removed classification delegates share one argument type per level (table,
        ''' column and row), so a single method can handle both directions for that level.
        ''' </summary>
        Public Delegate Sub TableClassificationAddedEventHandler(source As ModelView,
                                                                   e As TableViewClassificationEventArgs)

        Public Delegate Sub TableClassificationRemovedEventHandler(source As ModelView,
                                                                     e As TableViewClassificationEventArgs)

        Public Delegate Sub ColumnClassificationAddedEventHandler(source As ModelView,
                                                                   e As ColumnViewClassificationEventArgs)

        Public Delegate Sub ColumnClassificationRemovedEventHandler(source As ModelView,
                                                                     e As ColumnViewClassificationEventArgs)

        Public Delegate Sub RowClassificationAddedEventHandler(source As ModelView,
                                                                e As RowViewClassificationEventArgs)

        Public Delegate Sub RowClassificationRemovedEventHandler(source As ModelView,
                                                                e As RowViewClassificationEventArgs)

        ''' <summary>
        ''' Unlike the classification delegates, the added and removed view delegates each take
        ''' their own argument type.
        ''' </summary>
        Public Delegate Sub TableViewAddedEventHandler(source As ModelView,
                                                           e As TableViewAddedEventArgs)

        Public Delegate Sub TableViewRemovedEventHandler(source As ModelView,
                                                         e As TableViewRemovedEventArgs)

        ''' <summary>
        ''' From here on the first parameter is named sender rather than source. This only matters
        ''' when Invoke is called with named arguments.
        ''' </summary>
        Public Delegate Sub ColumnViewAddedEventHandler(sender As ModelView,
                                                        e As ColumnViewAddedEventArgs)

        Public Delegate Sub ColumnViewRemovedEventHandler(sender As ModelView,
                                                          e As ColumnViewRemovedEventArgs)

        Public Delegate Sub RowViewAddedEventHandler(sender As ModelView,
                                                     e As RowViewAddedEventArgs)

        Public Delegate Sub RowViewRemovedEventHandler(sender As ModelView,
                                                       e As RowViewRemovedEventArgs)

        ''' <summary>
        ''' Clearing groups has its own argument type, separate from the add and remove group
        ''' notifications.
        ''' </summary>
        Public Delegate Sub RowViewGroupsClearedEventHandler(sender As ModelView,
                                                             e As RowViewGroupsClearedEventArgs)

        Public Delegate Sub RowViewGroupAddedEventHandler(sender As ModelView,
                                                          e As RowViewGroupAddedEventArgs)

        Public Delegate Sub RowViewGroupRemovedEventHandler(sender As ModelView,
                                                            e As RowViewGroupRemovedEventArgs)


        ''' <summary>
        ''' Filtered-in status has its own clear and change delegates, separate from group
        ''' membership.
        ''' </summary>
        Public Delegate Sub RowViewGroupFilteredInClearedEventHandler(sender As ModelView,
                                                                      e As RowViewGroupFilteredInClearedEventArgs)


        Public Delegate Sub RowViewGroupFilteredInStatusChangedEventHandler(
            sender As ModelView,
            e As RowViewGroupFilteredInStatusChangedEventArgs)

        ''' <summary>
        ''' Its argument type is RowViewAppearance3DOverrideEventArgs, without the Changed suffix
        ''' the delegate name has.
        ''' </summary>
        Public Delegate Sub RowViewAppearance3DOverrideChangedEventHandler(
            sender As ModelView,
            e As RowViewAppearance3DOverrideEventArgs)

        ''' <summary>
        ''' Declared inside ModelView with ModelView as sender. This keeps it apart from any other
        ''' type named DisposedEventHandler.
        ''' </summary>
        Public Delegate Sub DisposedEventHandler(sender As ModelView,
                                                 e As EventArgs)

#End Region

    End Class

End Namespace
