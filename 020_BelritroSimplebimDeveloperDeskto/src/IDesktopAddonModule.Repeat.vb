Imports System.Collections.ObjectModel
Imports System.Reflection
Imports Belritro.simplebim.Developer.Core

''' <summary>Interface for add-ons wrap library to modules.</summary>
<ObfuscationAttribute(Feature:="namespace", Exclude:=True, ApplyToMembers:=True)>
Public Interface IDesktopAddonModule
    Inherits IModule

    ''' <summary>Get modules registered with add-on.</summary>
    ReadOnly Property Modules As ReadOnlyCollection(Of Guid)

    ''' <summary>Handler for application startup sequence.</summary>
    Sub ApplicationStartup()

    ''' <summary>Handler for application close sequence.</summary>
    Sub ApplicationClose()

End Interface
