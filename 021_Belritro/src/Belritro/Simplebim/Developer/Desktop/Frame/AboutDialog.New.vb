' Builds the about dialog's controls, then keeps the given module loader and platform extension in
' private fields for the form's other code.
Imports Belritro.Simplebim.Developer.Desktop.Common
Imports Belritro.Simplebim.Developer.Desktop.Loader

Namespace Belritro.Simplebim.Developer.Desktop.Frame
    Partial Public Class AboutDialog
        Inherits System.Windows.Forms.Form

        Private _loader As ModuleLoader
        Private _extension As PlatformExtension

        Friend Sub New(moduleLoader As ModuleLoader, extension As PlatformExtension)
            ' Runs before the fields are assigned, so both are still Nothing during control setup.
            Me.InitializeComponent()
            Me._loader = moduleLoader
            Me._extension = extension
        End Sub

    End Class 'of class
End Namespace
