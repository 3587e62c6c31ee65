' Sets up the movie control. Its properties expose the scheduling settings, row groups and rows.
' ApplyPalette fills the timeline, zoom, highlight colour, frame fields and hide-objects check box
' from the movie settings, and ReleaseResources drops those references again. ApplyPalette first
' calls ConfigureTimelineControls, which fixes the track bar ranges and looks for a 3D palette
' among the player's palette instances, so the zoom default it sets is replaced afterwards by the
' stored mode. InitializeSchedule has an event-handler signature and binds the timeline view to a
' new CalendarData object. IsUpdating is set only at the end of ApplyPalette.
Imports System.Collections.ObjectModel
Imports ControlCMovieSettings
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Belritro.Simplebim.Developer.Desktop
Imports Infragistics.Win.UltraWinEditors

Namespace Belritro.Simplebim.Editor.Addon.CMovie
Partial Public Class ControlCMovie
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents tsmiShowEnd As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents upMain As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents usMain As Infragistics.Win.Misc.UltraSplitter
    Friend WithEvents upSettings As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents ucpHighlight As Infragistics.Win.UltraWinEditors.UltraColorPicker
    Friend WithEvents tlpSettings As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ulblColor As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ulblHideObjects As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ulblDuration As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ulblHeader As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ulblFrameRate As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents uneFrameRate As Infragistics.Win.UltraWinEditors.UltraNumericEditor

    ''' <summary>
    ''' Declared WithEvents, so handlers with Handles clauses on the player attach when it is
    ''' assigned and detach when ReleaseResources sets it to Nothing.
    ''' </summary>
    Private WithEvents _player As SingleModelPlayer
    Private WithEvents _modelView As ModelView

#Region "Properties"

    Friend ReadOnly Property GetMovieSettings() As MovieControlSettings
        Get
            Return SchedulingContext
        End Get
    End Property

    Friend ReadOnly Property GetModuleConfiguration() As ModuleConfiguration
        Get
            ' Derived from the current movie settings through GetConfiguration on each read.
            Return GetConfiguration(GetMovieSettings)
        End Get
    End Property

    Private ReadOnly Property HasGroups() As Boolean
        Get
            ' True only when the collection exists and holds at least one group; Nothing and an
            ' empty collection both give False.
            Return RowGroups IsNot Nothing AndAlso RowGroups.Count > 0
        End Get
    End Property

    Public Property Groups() As RowViewGroupCollection
        Get
            Return RowGroups
        End Get
        Set(ByVal value As RowViewGroupCollection)
            RowGroups = value
        End Set
    End Property

    Private ReadOnly Property HasRows() As Boolean
        Get
            ' Same rule as HasGroups: a Nothing or empty row collection gives False.
            Return Rows2 IsNot Nothing AndAlso Rows2.Count > 0
        End Get
    End Property

    Public Property Rows() As RowViewCollection
        Get
            Return Rows2
        End Get
        Set(ByVal value As RowViewCollection)
            Rows2 = value
        End Set
    End Property

#End Region

#Region "Methods"


    ''' <summary>
    ''' Created 22.10.2008
    ''' </summary>
    Friend Sub ApplyPalette(ByVal o As PaletteCMovie)

        ' The palette is stored first, so the later steps, such as the caption change event, act
        ' on the new palette.
        Palette = o

        ' Must run before the zoom value is read from the settings, because it resets the zoom
        ' track bar to its default of 6.
        ConfigureTimelineControls()
        UpdateTrackBarRange()

        Palette.RaiseCaptionChanged(GetMovieSettings.GetLabel())

        'Show/hide časovej osy
        '----------------------------------------------------------------------------------------------------------
        udteTimeline.Visible = QueryHostReady(GetMovieSettings)
        utbTimeline.Visible = GetMovieSettings.GetPanelVisible()

        ' The movie mode is written as an integer into the zoom bar, whose range of 0 to 10 was
        ' set by ConfigureTimelineControls.
        Me.UltraTrackBarZoom.Value = CInt(GetMovieSettings.GetMovieMode())
        Me.utvMain.AllowAppointmentResize = GetMovieSettings.IsEnabled()
        ' When enabled, dragging an appointment copies it, otherwise it moves it; resizing is
        ' allowed only in the enabled case.
        If GetMovieSettings.IsEnabled() = True Then
            Me.utvMain.AppointmentDragMode = Infragistics.Win.UltraWinSchedule.TimelineViewAppointmentDragMode.Copy
        Else
            Me.utvMain.AppointmentDragMode = Infragistics.Win.UltraWinSchedule.TimelineViewAppointmentDragMode.Move
        End If

        ' With no start frame stored, the render time field falls back to 10.
        If GetMovieSettings.GetStartFrame() Is Nothing Then
            uneRenderTime.Value = 10
        Else
            uneRenderTime.Value = GetMovieSettings.GetStartFrame().Value
        End If

        If GetMovieSettings.GetColor().HasValue = True Then

            Me.ucpHighlight.Color = GetMovieSettings.GetColor().Value

        Else

            '0 znamená, že pri načítani sa nepodarilo načitat hodnotu -> naplnit defaultnou hodnotou
            Me.ucpHighlight.Color = Color.Green

        End If

        mInitializeCalendar()

        ' uneFrameRate is filled from GetEndFrame and falls back to 25 when that is Nothing.
        If GetMovieSettings.GetEndFrame() Is Nothing Then
            uneFrameRate.Value = 25
        Else
            uneFrameRate.Value = GetMovieSettings.GetEndFrame().Value
        End If

        uceHideObjects.Checked = GetMovieSettings.IsPinned()
        utvMain.Refresh()

        ' Set last, so it turns True only after every control above has received its value.
        IsUpdating = True

    End Sub

    Private Sub ConfigureTimelineControls()

        With Me.utbTimeline

            ' The timeline bar runs from 0 to 100 and starts at the middle value of 50. A click on
            ' the track moves it by LargeChange, which is 1, the same step as SmallChange.
            .TrackThickness = 0

            .MinValue = 0
            .MaxValue = 100
            .Value = 50

            .SmallChange = 1
            .LargeChange = 1

            .TrackClickAction = TrackClickAction.LargeChange

            .ButtonSettings.ShowIncrementButtons = Infragistics.Win.DefaultableBoolean.False
            .ButtonSettings.ShowMinMaxButtons = Infragistics.Win.DefaultableBoolean.False
        End With

        ' Keeps the thumb image assigned to the timeline bar; DirectCast requires the appearance
        ' image to be an Image or Nothing.
        _thumbImage = DirectCast(Me.utbTimeline.ThumbAppearance.Image, Image)

        With Me.UltraTrackBarZoom
            .MinValue = 0
            .MaxValue = 10
            .Value = 6 'default
            .TrackClickAction = TrackClickAction.LargeChange
            .ButtonSettings.ShowIncrementButtons = Infragistics.Win.DefaultableBoolean.False
            .ButtonSettings.ShowMinMaxButtons = Infragistics.Win.DefaultableBoolean.False
        End With

        ' Scans the player's palettes and keeps the first one that is a palette3DBase; a Nothing
        ' or empty list leaves Scene3D as it was.
        Dim paletteModules As ReadOnlyCollection(Of IPaletteModule) = _player.GetPaletteInstances()
        If paletteModules IsNot Nothing AndAlso paletteModules.Count > 0 Then
            For Each paletteModule As IPaletteModule In paletteModules
                If TypeOf paletteModule Is palette3DBase Then
                    Scene3D = DirectCast(paletteModule, palette3DBase)
                    Exit For
                End If
            Next
        End If

        If Scene3D Is Nothing Then
            With Me
                'Disable when palette is not available
                .ucmdPlay.Enabled = False
                .ucmdRender.Enabled = False
            End With
        End If

    End Sub

    ''' <summary>
    ''' Inicializuje calendar - aby bol schopny prijems dat
    ''' </summary>
    Private Sub InitializeSchedule(ByVal sender As Object, ByVal e As EventArgs)

        ' The look gets the Office2007 style before it is handed to the timeline view.
        GetCalendarLook().ViewStyle = Infragistics.Win.UltraWinSchedule.ViewStyle.Office2007

        Me.utvMain.CalendarLook = GetCalendarLook()

        ' Optimize the column sizing.
        Me.utvMain.ColumnWidth = 120
        ' Column widths are synchronised, starting from the 120 set above, and owners are sized by
        ' the columns in their group.
        Me.utvMain.ColumnSizing = Infragistics.Win.UltraWinSchedule.TimelineViewColumnSizing.Sync
        Me.utvMain.OwnerSizing = Infragistics.Win.UltraWinSchedule.TimelineViewOwnerSizing.ColumnsInGroup

        'Initialize the calendar data object
        _calendarData = New CalendarData()
        ' A new CalendarData replaces any earlier one and is initialized before it serves as the
        ' binding source below.
        _calendarData.Initialize()

        ' Initialize the times we are going to use
        _timelineDate = DateTime.Today.AddHours(8)

        'Hide the unassigned owner
        GetCalendarInfo().Owners.UnassignedOwner.Visible = False

        ' The default appointment binding map must exist before SetDataBinding points the
        ' appointments at _calendarData, with a data member name taken from localized text.
        BindingExtensions.CreateDefaultAppointmentBindingMap(GetCalendarInfo().DataBindingsForAppointments)
        GetCalendarInfo().DataBindingsForAppointments.SetDataBinding(_calendarData, Localization.KeyLookup.GetString(2426))
        ApplyDefaultOwnerBinding(GetCalendarInfo().DataBindingsForOwners)
        ' Owners are bound to the same CalendarData object, so appointments and owners come from
        ' one source.
        GetCalendarInfo().DataBindingsForOwners.SetDataBinding(_calendarData, CStr(GetLocalizedText(2454)))

        ' Initialize the calendar we are going to use
        Me.utvMain.CalendarInfo = GetCalendarInfo()

        ' Set the date as needed
        utvMain.EnsureDateTimeVisible(_timelineDate)

    End Sub

#Region "Dealokácia"

    Friend Sub ReleaseResources()

        ' Clearing the WithEvents fields _player and _modelView also unhooks their Handles-clause
        ' handlers. The other fields are set to Nothing, so this control no longer refers to those
        ' objects.
        Palette = Nothing
        _player = Nothing
        SourceModel = Nothing
        _modelView = Nothing
        Scene3D = Nothing
        _calendarData = Nothing
        ViewCamera = Nothing
        RowGroups = Nothing
        Rows2 = Nothing
        SchedulingContext = Nothing

    End Sub

#End Region

#End Region

End Class
End Namespace
