' Holds a workspace layout built from a left area, which may contain a nested area, a bottom area
' and a separate list of canvas panels, and converts it into a free-form layout. AsFreeLayout
' copies each area's extents and panels into new free areas and turns every canvas panel into a
' palette panel in one final area. ReIndex numbers the canvases first, then the palettes of the
' left, nested and bottom areas, using one running counter. AreaPanels flattens the same three
' areas into one read-only list of palettes, opening any layout groups.
Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Settings

Namespace Workspace
    ''' <summary>
    ''' Represents workspace layout with two areas of canvases and palettes.
    '''  First one is placed on left side (height usually aprox. quarter of the workspace height) and  is usually used to display several canvases.
    '''  Second workspace area is placed in the bottom of the workspace and it is reserved only for Palette panels.
    ''' </summary>
    Public NotInheritable Class ComplexWorkspaceLayout
        Inherits WorkspaceLayoutBase

        Public ReadOnly Property CanvasPanels As List(Of WorkspaceCanvasPanel)

        Public ReadOnly Property AreaLeft As ComplexWorkspaceArea

        Public ReadOnly Property AreaBottom As ComplexWorkspaceArea
        ''' <summary>
        ''' Areas are added in a fixed order: the nested area if present, then the left area, the
        ''' bottom area and finally the canvas area. The existing panel objects are added to the new
        ''' areas, so both layouts refer to the same panel instances.
        ''' </summary>
        Public Function AsFreeLayout(moduleGuid As Guid, moduleName As String) As FreeWorkspaceLayout
            Dim freeLayout As New FreeWorkspaceLayout(moduleGuid, moduleName)
            Dim paletteCell As WorkspacePalettePanel
            Dim canvasArea As FreeWorkspaceArea

            ' The nested area is added before its parent left area, so it comes first in the free
            ' layout's area order.
            If Me.AreaLeft.HasNestedArea Then
                canvasArea = New FreeWorkspaceArea(Me.AreaLeft.NestedArea.InitialExtents, WorkspaceAreaLocation.Left)
                freeLayout.AddArea(canvasArea, False, False)

                For Each appPanel As WorkspacePanelBase In Me.AreaLeft.NestedArea.Panels
                    canvasArea.Panels.Add(appPanel)
                Next
            End If

            'leva strana
            canvasArea = New FreeWorkspaceArea(Me.AreaLeft.InitialExtents, WorkspaceAreaLocation.Left)
            freeLayout.AddArea(canvasArea, False, False)

            For Each appPanel As WorkspacePanelBase In Me.AreaLeft.Panels
                canvasArea.Panels.Add(appPanel)
            Next

            canvasArea = New FreeWorkspaceArea(Me.AreaBottom.InitialExtents, WorkspaceAreaLocation.Bottom)
            freeLayout.AddArea(canvasArea, False, False)

            For Each appPanel As WorkspacePanelBase In Me.AreaBottom.Panels
                canvasArea.Panels.Add(appPanel)
            Next

            ' The last area has no extents and is the only one added with the first flag set to
            ' True. It receives one palette per canvas panel.
            canvasArea = New FreeWorkspaceArea(Nothing, WorkspaceAreaLocation.Left)
            freeLayout.AddArea(canvasArea, True, False)

            ' With exactly one canvas, the direction is left unchanged. With none or several, the
            ' area is set to Stacked; with none it also stays empty.
            If Me.CanvasPanels.Count = 1 Then
                'ide o jedno canvas okno
                paletteCell = New WorkspacePalettePanel(0, Me.CanvasPanels(0).CanvasGuid, Me.CanvasPanels(0).GlobalName, True)

                Me.CanvasPanels(0).CanvasConfiguration.Copy(paletteCell.PaletteConfiguration)

                paletteCell.PaletteSettings = Me.CanvasPanels(0).ClonedCanvasSettings

                canvasArea.Panels.Add(paletteCell)
            Else
                'sklada
                canvasArea.LayoutDirection = WorkspaceLayoutDirection.Stacked

                'dalsie palety v dalsich canvasoch
                For Each canvasPanel As WorkspaceCanvasPanel In Me.CanvasPanels
                    paletteCell = New WorkspacePalettePanel(0, canvasPanel.CanvasGuid, canvasPanel.GlobalName, True)

                    canvasPanel.CanvasConfiguration.Copy(paletteCell.PaletteConfiguration)

                    paletteCell.PaletteSettings = canvasPanel.ClonedCanvasSettings

                    canvasArea.Panels.Add(paletteCell)
                Next
            End If

            Return freeLayout

        End Function

        ''' <summary>
        ''' The counter runs across canvases, left area, nested area and bottom area in that order.
        ''' For example, two canvases get 0 and 1; a left area holding one palette and a group of
        ''' two palettes then gets 2, 3 and 4.
        ''' </summary>
        Public Overrides Sub ReIndex()
            Dim counter As Integer = 0
            'canvasy
            For Each appPanel In Me.CanvasPanels

                appPanel.UpdateCanvasIndex(counter)

                counter += 1

            Next

            'panely v leva stlpcovej oblasti
            Dim workspaceArea As ComplexWorkspaceArea = Me.AreaLeft
            ' Counter is passed ByRef, so each call continues numbering where the previous call
            ' stopped.
            ReIndexPanels(workspaceArea.Panels, counter)

            If Me.AreaLeft.HasNestedArea Then
                workspaceArea = Me.AreaLeft.NestedArea
                ReIndexPanels(workspaceArea.Panels, counter)

            End If

            'panely v dolnej oblasti screenu
            workspaceArea = Me.AreaBottom
            ReIndexPanels(workspaceArea.Panels, counter)

        End Sub

        ''' <summary>
        ''' Any panel that is not a palette is cast to WorkspaceLayoutGroup, so every entry must be
        ''' one of those two types or the cast throws.
        ''' </summary>
        Private Sub ReIndexPanels(areaPanels As List(Of WorkspacePanelBase), ByRef counter As Integer)
            Dim palettePanel As WorkspacePalettePanel

            For Each appPanel In areaPanels
                If TypeOf appPanel Is WorkspacePalettePanel Then
                    palettePanel = CType(appPanel, WorkspacePalettePanel)
                    palettePanel.SetIndex(counter)
                    counter += 1

                Else
                    For Each groupPanel As WorkspacePalettePanel In CType(appPanel, WorkspaceLayoutGroup).Panels
                        groupPanel.SetIndex(counter)
                        counter += 1
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' Rebuilt on every read in the order left, nested, bottom, with groups flattened into
        ''' their palettes. Canvas panels are not included.
        ''' </summary>
        Public Overrides ReadOnly Property AreaPanels As ReadOnlyCollection(Of WorkspacePalettePanel)
            Get
                Dim panels As New List(Of WorkspacePalettePanel)

                AddPanelsToList(Me.AreaLeft.Panels, panels)
                If Me.AreaLeft.HasNestedArea Then AddPanelsToList(Me.AreaLeft.NestedArea.Panels, panels)

                AddPanelsToList(Me.AreaBottom.Panels, panels)

                Return panels.AsReadOnly
            End Get
        End Property


        ''' <summary>
        ''' Uses the same palette-or-group rule as ReIndexPanels, so the list order matches the
        ''' index order ReIndex assigns after the canvases.
        ''' </summary>
        Private Sub AddPanelsToList(areaPanels As List(Of WorkspacePanelBase), list As List(Of WorkspacePalettePanel))

            For Each appPanel In areaPanels
                If TypeOf appPanel Is WorkspacePalettePanel Then
                    list.Add(CType(appPanel, WorkspacePalettePanel))

                Else
                    For Each groupPanel As WorkspacePalettePanel In CType(appPanel, WorkspaceLayoutGroup).Panels
                        list.Add(groupPanel)
                    Next
                End If
            Next
        End Sub
    End Class
End Namespace
