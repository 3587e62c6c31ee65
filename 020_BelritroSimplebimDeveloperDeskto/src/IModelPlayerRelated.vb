Imports Belritro.Simplebim.Developer.Desktop.Players

''' <summary>
''' A module that is handed the model player it works with (palettes implement it through
''' IPaletteModule).
''' </summary>
Public Interface IModelPlayerRelated

    Sub SetPlayer(player As SingleModelPlayer)

End Interface
