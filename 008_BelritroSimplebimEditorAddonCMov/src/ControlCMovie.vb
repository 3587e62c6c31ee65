' Holds the designer-declared part of a user control: Infragistics panels, a splitter, labels, a
' color picker and a frame-rate editor. It also holds private references to a model, a model view,
' a 3D palette, calendar data, a camera, a playback state and several integer counters. The
' WithEvents fields let Handles clauses in other parts of the class bind to their events. Dispose
' tears down the components container before the base control.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinSchedule

Namespace Belritro.Simplebim.Editor.Addon.CMovie
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
    Partial Public Class ControlCMovie
        Inherits UserControl

        ''' <summary>
        ''' Disposed only when Dispose runs with disposing True and the container has been created;
        ''' otherwise it is left alone.
        ''' </summary>
        Private _components As System.ComponentModel.IContainer
        Friend WithEvents ShowEndMenuItem As ToolStripMenuItem
        Friend WithEvents tsmiShowAll As ToolStripMenuItem
        Friend WithEvents MainPanel As UltraPanel
        Friend WithEvents MainSplitter As UltraSplitter
        Friend WithEvents SettingsPanel As UltraPanel
        Friend WithEvents HighlightColorPicker As UltraColorPicker
        Friend WithEvents SettingsLayoutPanel As TableLayoutPanel
        Friend WithEvents ColorLabel As UltraLabel
        Friend WithEvents HideObjectsLabel As UltraLabel
        Friend WithEvents DurationLabel As UltraLabel
        Friend WithEvents HeaderLabel As UltraLabel
        Friend WithEvents FrameRateLabel As UltraLabel
        Friend WithEvents FrameRateEditor As UltraNumericEditor

        Private Palette As PaletteCMovie

        Private SourceModel As Model
        ''' <summary>
        ''' Declared WithEvents, so assigning a different view moves any Handles-bound handlers to
        ''' the new object.
        ''' </summary>
        Friend WithEvents ActiveModelView As ModelView
        Private Scene3D As Palette3DBase
        Private _calendarData As CalendarData
        Private RowGroups As RowViewGroupCollection
        Private Rows2 As RowViewCollection
        Private Appearance As Appearance3D

        Private _timelineDate As DateTime
        Private State As PlaybackState
        Private _thumbImage As Image

        Private ViewCamera As Camera
        Private CreationFilter As TimelineViewCreationFilter
        Private SchedulingContext As ControlCMovieSettings.MovieControlSettings
        Private IsInitialized As Boolean
        Private SelectedDate As DateTime?
        Private ScheduleOwner As Owner

        Private IsUpdating As Boolean
        Private FrameIndex As Integer
        Private RowIndex As Integer
        Private GroupIndex As Integer
        Private ItemIndex As Integer

        Public Const DEFAULTTASKNAME As String = "Default Task"
        Public Const DEFAULTRESOURCENAME As String = "Default Resource"
        Public Const DEFAULTLOCATIONNAME As String = "Default Location"
        Public Const DEFAULTRESOURCETYPENAME As String = "Default Resource Type"
        Public Const DEFAULTTASKTYPENAME As String = "Default Task Type"

        ''' <summary>
        ''' Shared and mutable rather than Const, because Color is a structure; an assignment here
        ''' changes the value seen by every instance.
        ''' </summary>
        Public Shared DEFAULTCOLOR As Color = Color.AliceBlue

        <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' The Finally block makes the base Dispose run even if disposing the container throws.
            Try
                ' When disposing is False the call comes from finalization, so managed objects are
                ' not touched.
                If disposing AndAlso _components IsNot Nothing Then
                    _components.Dispose()
                End If
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub

    End Class

End Namespace
