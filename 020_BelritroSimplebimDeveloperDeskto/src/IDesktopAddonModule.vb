' An IModule that exposes module Guids and hooks application startup and close.
Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core

Public Interface IDesktopAddonModule
    Inherits IModule

    ReadOnly Property Modules As ReadOnlyCollection(Of Guid)

    Sub ApplicationStartup()
    Sub ApplicationClose()

End Interface
