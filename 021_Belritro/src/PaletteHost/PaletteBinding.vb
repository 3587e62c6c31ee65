' Holds a palette module together with its module options, both set once in the constructor and
' then exposed only through read-only properties.
Namespace PaletteHost
Friend Class PaletteBinding

    ''' <summary>
    ''' Arguments are stored unchecked, so Nothing passed here comes back from the properties.
    ''' </summary>
    Friend Sub New(paletteModule As Belritro.simplebim.Developer.Desktop.IPaletteModuleAsync, context As Palettes.ModuleOptions)
        _module = paletteModule
        _context = context
    End Sub

    Private _module As Belritro.simplebim.Developer.Desktop.IPaletteModuleAsync
    Private _context As Palettes.ModuleOptions

    Friend ReadOnly Property PaletteModule As Belritro.simplebim.Developer.Desktop.IPaletteModuleAsync
        Get
            Return _module
        End Get
    End Property

    Friend ReadOnly Property Context As Palettes.ModuleOptions
        Get
            Return _context
        End Get
    End Property
End Class
End Namespace
