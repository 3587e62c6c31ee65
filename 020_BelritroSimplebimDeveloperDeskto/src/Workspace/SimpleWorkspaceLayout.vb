Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.Settings
Imports Belritro.Simplebim.Developer.Workspace


Namespace Workspace

	''' <summary>
	''' Simple layout with fixed left, right and bottom areas; the canvas is held apart and is never
	''' one of the area panels.
	''' </summary>
	Public NotInheritable Class SimpleWorkspaceLayout : Inherits WorkspaceLayoutBase

		' INTERNAL VALUES

#Region "Internal: Instance members"


		Private _canvasGuid As Guid
		Private _canvasConfig As Belritro.Simplebim.Developer.Core.ModuleConfiguration
		Private _canvasSettings As StandaloneSettings
		Private _canvasGlobalName As String
		Private _areaLeft, _areaRight, _areaBottom As SimpleWorkspaceArea

#End Region


		' EXPOSED LAYOUT PROPERTY

#Region "Public: Layout properties"

		''' <summary>
		''' Each area is added to the free layout before its panels are filled. Only the canvas area
		''' passes True as the first flag of AddArea.
		''' </summary>
		Public Function AsFreeLayout(ByVal moduleGuid As Guid, ByVal moduleName As String) As FreeWorkspaceLayout

			' The free layout 
			Dim freeLayout As New FreeWorkspaceLayout(moduleGuid, moduleName)

			' Get the workspace panel from enumerator 
			Dim panel As WorkspacePalettePanel

			' The virtual free workspace area
			Dim virtualArea As FreeWorkspaceArea

			' The new virtual free panel
			Dim virtualPanel As WorkspacePalettePanel


			' Add left area to free layout
			virtualArea = New FreeWorkspaceArea(Me.AreaLeft.InitialExtents, WorkspaceAreaLocation.Left)
			freeLayout.AddArea(virtualArea, False, False)
			For Each panel In Me.AreaLeft.Panels
				virtualArea.Panels.Add(panel)
			Next

			' Add right area to free layout
			virtualArea = New FreeWorkspaceArea(Me.AreaRight.InitialExtents, WorkspaceAreaLocation.Right)
			freeLayout.AddArea(virtualArea, False, False)
			For Each panel In Me.AreaRight.Panels
				virtualArea.Panels.Add(panel)
			Next

			' Add bottom area to free layout
			virtualArea = New FreeWorkspaceArea(Me.AreaBottom.InitialExtents, WorkspaceAreaLocation.Bottom)
			freeLayout.AddArea(virtualArea, False, False)
			For Each panel In Me.AreaBottom.Panels
				virtualArea.Panels.Add(panel)
			Next

			' Add canvas to free layout via virtual free area
			virtualArea = New FreeWorkspaceArea(Nothing, WorkspaceAreaLocation.Left)
			freeLayout.AddArea(virtualArea, True, False)
			' The canvas panel is created with index 0, while ReIndex numbers area panels from 1.
			virtualPanel = New WorkspacePalettePanel(0, Me.CanvasGuid, Me.CanvasGlobalName, True)
			Me.CanvasConfiguration.Copy(virtualPanel.PaletteConfiguration)
			' The settings are cloned so that the free layout's canvas does not share a settings
			' object with this layout. The value is Nothing when this layout has no canvas
			' settings.
			virtualPanel.PaletteSettings = Me.ClonedCanvasSettings
			virtualArea.Panels.Add(virtualPanel)

			' Return the converted layout
			Return freeLayout
		End Function

		Public ReadOnly Property CanvasGuid As Guid
			Get
				Return Me._canvasGuid
			End Get
		End Property

		Public ReadOnly Property HasCanvasGlobalName As Boolean
			Get
				' An empty string counts as having no global name.
				Return Not String.IsNullOrEmpty(Me._canvasGlobalName)
			End Get
		End Property

		Public ReadOnly Property CanvasGlobalName As String
			Get
				Return Me._canvasGlobalName
			End Get
		End Property

		Public ReadOnly Property ClonedCanvasSettings As StandaloneSettings
			Get
				' Just clone object
				If Not Me._canvasSettings Is Nothing Then Return Me._canvasSettings.Clone()

				Return Nothing
			End Get
		End Property

		''' <summary>
		''' This returns the shared instance, so changes to it affect this layout. Use
		''' ClonedCanvasSettings to get an independent copy.
		''' </summary>
		Public ReadOnly Property CanvasSettings As StandaloneSettings
			Get
				Return Me._canvasSettings
			End Get
		End Property

		Public ReadOnly Property CanvasConfiguration As Belritro.Simplebim.Developer.Core.ModuleConfiguration
			Get
				Return Me._canvasConfig
			End Get
		End Property

		''' <summary>
		''' Panels are listed in the order left, then right, then bottom, and the canvas is not
		''' included. A new list is built on every call.
		''' </summary>
		Public Overrides ReadOnly Property AreaPanels As ReadOnlyCollection(Of WorkspacePalettePanel)
			Get
				Dim panels As New List(Of WorkspacePalettePanel)
				Me.GetAreaPanels(Me.AreaLeft.Panels, panels)
				Me.GetAreaPanels(Me.AreaRight.Panels, panels)
				Me.GetAreaPanels(Me.AreaBottom.Panels, panels)

				Return panels.AsReadOnly()
			End Get
		End Property
		Private Sub GetAreaPanels(ByVal areaPanels As List(Of WorkspacePalettePanel), ByVal globalList As List(Of WorkspacePalettePanel))
			For Each paletteConfig As WorkspacePalettePanel In areaPanels
				globalList.Add(paletteConfig)
			Next
		End Sub

#End Region


#Region "Public: Reindex"

		''' <summary>
		''' Numbers panels 1..n in AreaPanels order. For example, with 2 left, 1 right and 1 bottom
		''' panel, the left panels get 1 and 2, the right panel 3 and the bottom panel 4.
		''' </summary>
		Public Overrides Sub ReIndex()
			'  Disclaimer 
			'    Index for CANVASES differs from index for ALL PANELS
			'    but here we re-index all PANELS because we expect here 
			'    that canvas is in free layout only

			' Reset index 
			Dim index As Integer = 0

			' Re-index all panels in a area
			For Each panel As WorkspacePalettePanel In Me.AreaPanels
				' Incrementing before the update makes the first index 1.
				index += 1
				panel.SetIndex(index)
			Next

		End Sub

#End Region


#Region "Public: Areas collection"

		Public ReadOnly Property AreaLeft As SimpleWorkspaceArea
			Get
				Return _areaLeft
			End Get
		End Property

		Public ReadOnly Property AreaRight As SimpleWorkspaceArea
			Get
				Return _areaRight
			End Get
		End Property

		Public ReadOnly Property AreaBottom As SimpleWorkspaceArea
			Get
				Return _areaBottom
			End Get
		End Property


#End Region
	End Class


End Namespace
