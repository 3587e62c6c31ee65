' Sizes the outer dock areas from a workspace's relative extents, sets the close, float and pin
' rights of a module entry's pane, and builds the options control a palette module is shown in.
' Panel and canvas modules both go through AddModuleToArea, the canvas one without a symbolizer.
' Each area resize ends in StoreCanvasSize, so _savedWidth and _savedHeight follow the canvas
' control after every ApplyAreaSize call, whatever location it was given.
Imports Belritro.simplebim.Developer.Desktop
Imports Belritro.simplebim.Developer.Desktop.Workspace
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinDock
Imports ModuleWorkspace
Imports PaletteEvents
Imports PaletteHost

' Members of PaletteInstanceBroker.Modules that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace PaletteDocking
Partial Friend Class PaletteInstanceBroker

        ''' <summary>
        ''' RelativeExtent is a percentage of the form, then clamped in pixels: the minimum first,
        ''' the maximum second, so when both are set and the minimum exceeds the maximum, the
        ''' maximum wins. Left and right areas get a new width and the top area a new height; any
        ''' other location keeps its size.
        ''' </summary>
        Private Sub ApplyAreaSize(ByVal areaPane As DockAreaPane, ByVal location As WorkspaceAreaLocation, ByVal extents As WorkspaceComponentExtents)
            Dim paneWidth As Integer
            Dim paneHeight As Integer

            Select Case location

                Case WorkspaceAreaLocation.OuterLeft, WorkspaceAreaLocation.OuterRight
                    ' Example: a 1200-pixel-wide form at 25 gives 300; a 350 minimum raises it to
                    ' 350, and a 320 maximum then lowers it to 320.
                    paneWidth = CInt(Me._parentForm.Width * (extents.RelativeExtent / 100))

                    If extents.HasMinExtentInPixels Then
                        If extents.MinExtentInPixels > paneWidth Then
                            paneWidth = extents.MinExtentInPixels
                        End If
                    End If
                    If extents.HasMaxExtentInPixels Then
                        If extents.MaxExtentInPixels < paneWidth Then
                            paneWidth = extents.MaxExtentInPixels
                        End If
                    End If
                    areaPane.Size = New Drawing.Size(paneWidth, areaPane.Size.Height)
                Case WorkspaceAreaLocation.OuterTop
                    ' The anchor control's height is taken off the form height first: a 900-pixel
                    ' form, a 100-pixel anchor and 20 give 160.
                    paneHeight = CInt((Me._parentForm.Height - CType(Me._anchorControl, System.Windows.Forms.Control).Height) * (extents.RelativeExtent / 100))

                    If extents.HasMinExtentInPixels Then
                        If extents.MinExtentInPixels > paneHeight Then
                            paneHeight = extents.MinExtentInPixels
                        End If
                    End If
                    If extents.HasMaxExtentInPixels Then
                        If extents.MaxExtentInPixels < paneHeight Then
                            paneHeight = extents.MaxExtentInPixels
                        End If
                    End If
                    areaPane.Size = New Drawing.Size(areaPane.Size.Width, paneHeight)
            End Select

            Me.StoreCanvasSize()
        End Sub

        ''' <summary>
        ''' Floating entries are left as they are. Pane names are compared exactly with resource
        ''' texts, and only the close right also depends on the palettes not being locked.
        ''' </summary>
        Private Sub ApplyDockSettings(ByVal entry As ModuleEntry)
            If Not (entry.GetAreaLocation() = WorkspaceAreaLocation.Floating) Then

                If Not Me._parentForm.Options.LockPalettes And entry.GetName() <> ResourceStrings.StringTable.GetString(38996) Then
                    entry.GetDockPane().Settings.AllowClose = DefaultableBoolean.True
                    Me._parentForm.Refresh()
                End If

                If entry.GetName() = ResourceStrings.StringTable.GetString(39020) Then
                    entry.GetDockPane().Settings.AllowFloating = DefaultableBoolean.False
                End If

                If entry.GetName() = ResourceStrings.StringTable.GetString(39040) Then
                    entry.GetDockPane().Settings.AllowPin = DefaultableBoolean.False
                End If
            End If
        End Sub

        Private Function IsActiveModule(ByVal moduleId As Guid) As Boolean
            Return Me.ActiveModuleId.Equals(moduleId)
        End Function

        Private Sub StoreCanvasSize()
            If Me.CanvasControl IsNot Nothing Then
                Me._savedWidth = Me.CanvasControl.Size.Width
                Me._savedHeight = Me.CanvasControl.Size.Height
            End If
        End Sub

        Private Sub SaveDockPosition()
            Me._initialOffsetX = Me._parentForm.Width
            Me._activeCount = Me._parentForm.Height
        End Sub

        ''' <summary>
        ''' The control is captioned with the module name, enabled and set to fill its pane, but it
        ''' hosts nothing yet: Begin is what puts the module's UserControl into it.
        ''' </summary>
        Private Function CreateModulePane(ByVal paletteModule As IPaletteModule) As Palettes.ModuleOptions
            Dim options As Palettes.ModuleOptions

            options = New Palettes.ModuleOptions(CStr(paletteModule.Name), True)
            options.Dock = System.Windows.Forms.DockStyle.Fill
            options.Refresh()
            Return options
        End Function

        Private Sub AddPanelModule(ByVal panel As WorkspacePalettePanel, ByVal entry As ModuleEntry, ByVal groupPane As DockableGroupPane, ByVal paletteModule As IPaletteModule)
            Me.AddModuleToArea(panel.WorkspaceArea, panel.PanelSymbolizer, entry, groupPane, paletteModule)
        End Sub

        ''' <summary>
        ''' Unlike AddPanelModule, no symbolizer is passed for a canvas panel.
        ''' </summary>
        Private Sub AddCanvasModule(ByVal panel As WorkspaceCanvasPanel, ByVal entry As ModuleEntry, ByVal groupPane As DockableGroupPane, ByVal paletteModule As IPaletteModule)
            Me.AddModuleToArea(panel.WorkspaceArea, Nothing, entry, groupPane, paletteModule)
        End Sub

End Class
End Namespace
