Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView

' The delegates of the IncludeExcludeEngine events, written from the handlers that
' ModelViewValidationEngine attaches and from the engine's RaiseEvent calls.

Friend Delegate Sub IncludeExcludeLoadedInternalEventHandler(sender As IncludeExcludeEngine, e As IncludeExcludeLoadedInternalEventArgs)
''' <summary>
''' Both row delegates take the same args, which carry the changed rows, their tables and one
''' inclusion flag for the whole batch.
''' </summary>
Public Delegate Sub RowViewIncludeStatusChangedEventHandler(sender As IncludeExcludeEngine, e As RowViewIncludeStatusChangedEventArgs)
Public Delegate Sub RowViewIncludeStatusChangedInternalEventHandler(sender As IncludeExcludeEngine, e As RowViewIncludeStatusChangedEventArgs)
''' <summary>
''' The column args carry the changed columns, their tables and whether the included classification
''' was added or removed.
''' </summary>
Public Delegate Sub ColumnViewIncludeStatusChangedEventHandler(sender As IncludeExcludeEngine, e As ColumnViewIncludeStatusChangedEventArgs)
Friend Delegate Sub ColumnViewIncludeStatusChangedInternalEventHandler(sender As IncludeExcludeEngine, e As ColumnViewIncludeStatusChangedEventArgs)
Public Delegate Sub ModelViewReloadedEventHandler(sender As IncludeExcludeEngine, e As ModelViewReloadEventArgs)
''' <summary>
''' The args wrap the whole batch of model view events, and this event is raised even while IsOn is
''' False.
''' </summary>
Public Delegate Sub ModelViewChangedEventHandler(sender As IncludeExcludeEngine, e As ModelViewChangeEventArgs)
