' Declares, inside the partial SingleModelPlayer class, the handler signatures for its events.
' Every delegate takes the player itself as its first argument, typed as SingleModelPlayer rather
' than Object, so handlers can use it without a cast. The signatures come in groups: after and
' before changes to the active model view, model view activation, selection changes, and single
' signatures for drag and drop, workspace opening, palettes, messages and tool runs.
Option Explicit On
Option Strict On

Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports Belritro.Simplebim.Developer.Desktop.Players.Tools

Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Entities
Imports Belritro.Simplebim.Developer.Core.Runtime
Imports Belritro.Simplebim.Developer.Core.Runtime.Loader
Imports Belritro.Simplebim.Developer.Data
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers

Imports Belritro.Simplebim.Developer.Core.Progress
Imports Belritro.Simplebim.Developer.Desktop.Workspace
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Players
Partial Public Class SingleModelPlayer


    ''' <summary>
    ''' Of these three after-change signatures, only the reload one carries specific data in a
    ''' ModelViewReloadEventArgs; the other two pass plain EventArgs.
    ''' </summary>
    Public Delegate Sub ActiveModelViewConfigurationChangedEventHandler(ByVal source As SingleModelPlayer, ByVal e As EventArgs)
    Public Delegate Sub ActiveModelViewModelChangedEventHandler(ByVal source As SingleModelPlayer, ByVal e As EventArgs)
    Public Delegate Sub ActiveModelViewReloadedEventHandler(ByVal source As SingleModelPlayer, ByVal e As ModelViewReloadEventArgs)


    ''' <summary>
    ''' Before-change counterparts of the three signatures above; unlike its after-change partner,
    ''' the reload one here passes plain EventArgs.
    ''' </summary>
    Public Delegate Sub BeforeActiveModelViewConfigurationChangeEventHandler(ByVal source As SingleModelPlayer, ByVal e As EventArgs)
    Public Delegate Sub BeforeActiveModelViewModelChangeEventHandler(ByVal source As SingleModelPlayer, ByVal e As EventArgs)
    Public Delegate Sub BeforeActiveModelViewReloadEventHandler(ByVal source As SingleModelPlayer, ByVal e As EventArgs)


    ''' <summary>
    ''' Both activation signatures take ModelViewActivateEventArgs, so one argument type serves
    ''' before and after activation.
    ''' </summary>
    Public Delegate Sub BeforeModelViewActivateEventHandler(ByVal source As SingleModelPlayer, ByVal e As ModelViewActivateEventArgs)
    Public Delegate Sub ModelViewActivatedEventHandler(ByVal source As SingleModelPlayer, ByVal e As ModelViewActivateEventArgs)


    ''' <summary>
    ''' Each selection level, table, column and row, has its own argument type.
    ''' </summary>
    Public Delegate Sub TableViewSelectionChangedEventHandler(ByVal source As SingleModelPlayer, ByVal e As TableViewSelectionChangedEventArgs)
    Public Delegate Sub ColumnViewSelectionChangedEventHandler(ByVal source As SingleModelPlayer, ByVal e As ColumnViewSelectionChangedEventArgs)
    Public Delegate Sub RowViewSelectionChangedEventHandler(ByVal source As SingleModelPlayer, ByVal e As RowViewSelectionChangedEventArgs)


    ''' <summary>
    ''' From here on the first parameter is named sender instead of source; its type is unchanged.
    ''' </summary>
    Public Delegate Sub DragDropLandedEventHandler(ByVal sender As SingleModelPlayer, ByVal e As DragDropLandedEventArgs)

    Public Delegate Sub OpenWorkspaceRequestedEventHandler(ByVal sender As SingleModelPlayer, ByVal e As OpenWorkspaceRequestEventArgs)

    ''' <summary>
    ''' Adding and removing a palette instance share PaletteEventArgs.
    ''' </summary>
    Public Delegate Sub PaletteInstanceAddedEventHandler(ByVal sender As SingleModelPlayer, ByVal e As PaletteEventArgs)
    Public Delegate Sub PaletteInstanceRemovedEventHandler(ByVal sender As SingleModelPlayer, ByVal e As PaletteEventArgs)

    Public Delegate Sub MessageSentEventHandler(ByVal sender As SingleModelPlayer, ByVal e As MessageEventArgs)


    ''' <summary>
    ''' Before and after a tool run use different argument types.
    ''' </summary>
    Public Delegate Sub BeforeRunToolEventHandler(ByVal sender As SingleModelPlayer, ByVal e As BeforeRunToolEventArgs)
    Public Delegate Sub ToolRunEventHandler(ByVal sender As SingleModelPlayer, ByVal e As ToolRunEventArgs)

End Class
End Namespace
