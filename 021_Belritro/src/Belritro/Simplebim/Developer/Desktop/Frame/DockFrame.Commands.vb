Namespace Belritro.Simplebim.Developer.Desktop.Frame

    Partial Public Class DockFrame

        ''' <summary>
        ''' The ribbon's new-cube command (DoRibbonToolClick "DawnOfTheCube"; no piece declared it):
        ''' the built-in close asks to save a modified cube, then starts a new empty one.
        ''' </summary>
        Private Sub CreateNewCube()
            Me.BuiltInFunctions.CloseCube()
        End Sub

        ''' <summary>
        ''' The quick-open command (DoRibbonToolClick "QuickOpen", "QuickOpenCube"; no piece declared
        ''' it): asks for a cube file and opens it, reporting a failure.
        ''' </summary>
        Private Sub ShowQuickOpen()
            Me.OpenCubeFromFile(False)
        End Sub

        ''' <summary>
        ''' Set while an export runs (BuiltInFunctions.4 saves, sets and restores it; no piece
        ''' declared it).
        ''' </summary>
        Friend Property IsPreviewRequested As Boolean

        ''' <summary>
        ''' The palette broker (ApplicationFrame and BuiltInFunctions reach it under these names).
        ''' </summary>
        Friend ReadOnly Property WorkspaceManager As PaletteInstanceBroker
            Get
                Return _workspaceManager
            End Get
        End Property

    End Class

End Namespace
