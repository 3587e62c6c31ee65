Imports Belritro.Simplebim.Developer.Desktop.Common
Imports Belritro.Simplebim.Developer.Desktop.Loader

Namespace Belritro.Simplebim.Developer.Desktop.Frame
    Partial Public Class AboutDialog
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Assigned only in the constructor.
        ''' </summary>
        Private mnP1oBCCg6 As ModuleLoader
        Private DjR1Ply90r As PlatformExtension

        ''' <summary>
        ''' Friend, so only code in this assembly can open the dialog. Both arguments are stored as
        ''' given, with no check for Nothing.
        ''' </summary>
        Friend Sub New(moduleLoader As ModuleLoader, extension As PlatformExtension)
            ' The two fields below are still Nothing while InitializeComponent runs, so designer
            ' code and any handlers it triggers must not rely on them.
            Me.InitializeComponent()
            Me.mnP1oBCCg6 = moduleLoader
            Me.DjR1Ply90r = extension
        End Sub

    End Class 'of class
End Namespace
