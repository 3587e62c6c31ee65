' Lets a module expose a read-write StandaloneSettings object to its host.
Imports Belritro.Simplebim.Developer.Core.Settings


Public Interface IWithModuleSettings
    Property Settings As StandaloneSettings
End Interface
