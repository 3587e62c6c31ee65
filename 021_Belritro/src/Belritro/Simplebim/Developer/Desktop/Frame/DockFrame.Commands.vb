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
        ''' Repaints the ribbon after the ribbon manager's enabled state changed (the palette broker
        ''' calls it when a workspace loads; no piece declared it).
        ''' </summary>
        Friend Sub UpdateRibbon()
            Me._DockFrame_Toolbars_Dock_Area_Top.Refresh()
        End Sub

        ''' <summary>
        ''' The palette the workspace reports as selected gets its ribbon tab; Nothing clears the
        ''' selection (ApplicationWorkspace calls it; no piece declared it).
        ''' </summary>
        Friend Sub SelectPalette(palette As IPaletteModule)
            If palette IsNot Nothing Then
                _ribbonManager.EnsurePaletteTab(palette)
            End If
        End Sub

        ''' <summary>
        ''' Set while an export runs (BuiltInFunctions.Export saves, sets and restores it; no piece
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
