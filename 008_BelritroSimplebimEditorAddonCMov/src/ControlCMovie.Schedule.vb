' Missing from the first commit: the constructor PaletteCMovie calls, the wiring of the handlers
' nothing wired, and the methods the other ControlCMovie files call without defining them
' (written from their callers).
Imports ControlCMovieSettings
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Desktop
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinSchedule

Namespace Belritro.Simplebim.Editor.Addon.CMovie
Partial Public Class ControlCMovie

    Public Sub New(player As SingleModelPlayer)
        InitializeComponent()
        _player = player
        SchedulingContext = New MovieControlSettings()
        ViewCamera = New Camera()
        CreationFilter = New TimelineViewCreationFilter()
        utvMain.CreationFilter = CreationFilter
        OnTimelineResize(utvMain, EventArgs.Empty)

        AddHandler Load, AddressOf HandleControlLoad
        AddHandler utvMain.SizeChanged, AddressOf OnTimelineResize
        AddHandler utvMain.MouseWheel, AddressOf OnMouseWheelZoom
        AddHandler utvMain.MouseClick, AddressOf OnAppointmentClick
        AddHandler utvMain.AppointmentEnteringEditMode, AddressOf OnAppointmentEnteringEditMode
        AddHandler utvMain.AfterActiveOwnerChanged, AddressOf OnActiveOwnerChanged
        AddHandler utvMain.DragEnter, AddressOf OnTimelineDragEnter
        AddHandler utvMain.DragDrop, AddressOf OnTimelineDragDrop
        AddHandler UltraGridTaskItemEditor.DragDrop, AddressOf UltraGridTaskItemEditor_DragDrop
        AddHandler UltraGridTaskItemEditor.DragOver, AddressOf UltraGridTaskItemEditor_DragOver
        AddHandler UltraGridTaskItemEditor.SelectionDrag, AddressOf UltraGridTaskItemEditor_MouseDown
        AddHandler tsmiShowAll.Click, AddressOf ApplyZoomLevel
        AddHandler uceHideObjects.CheckedChanged, AddressOf OnCheckedChanged
        AddHandler uneRenderTime.ValueChanged, AddressOf OnRenderTimeChanged
        AddHandler ucmdRender.Click, AddressOf UcmdViewCMovie_Click
    End Sub

    ''' <summary>
    ''' The room the timeline has: its height for owner rows (UpdateMaximumOwners), its width for
    ''' columns (ApplyZoomLevel).
    ''' </summary>
    Private Sub OnTimelineResize(sender As Object, e As EventArgs)
        GroupIndex = utvMain.ClientSize.Height
        ItemIndex = utvMain.ClientSize.Width
    End Sub

#Region "Settings"

    Private Shared Function GetConfiguration(settings As MovieControlSettings) As ModuleConfiguration
        Return settings.Configuration
    End Function

    Private Shared Function QueryHostReady(settings As MovieControlSettings) As Boolean
        Return settings.IsShown()
    End Function

    Private Shared Function CheckPendingState(settings As MovieControlSettings) As Boolean
        Return settings.AllowEditing()
    End Function

    ''' <summary>
    ''' Chooses the date property tasks start on.
    ''' </summary>
    Private Shared Sub AddTaskDateProperty(settings As MovieControlSettings, sourceKey As String)
        settings.AddTag(sourceKey)
    End Sub

#End Region

#Region "Calendar"

    ''' <summary>
    ''' Creates the calendar on first use, then the time scale of the zoom level and the highlight
    ''' appearance of the colour just loaded.
    ''' </summary>
    Private Sub mInitializeCalendar()
        If _calendarData Is Nothing Then
            InitializeSchedule(Me, EventArgs.Empty)
        End If
        RefreshAdditionalIntervals()
        UpdateHighlightAppearance()
    End Sub

    Private Shared Sub ApplyDefaultOwnerBinding(binding As OwnersDataBinding)
        binding.CreateDefaultAOwnerBindingMap()
    End Sub

    ''' <summary>
    ''' Binds the calendar again, so it reads the tasks and owners as they are now.
    ''' </summary>
    Private Sub RefreshBindings()
        GetCalendarInfo().DataBindingsForAppointments.SetDataBinding(_calendarData, Localization.KeyLookup.GetString(2426))
        GetCalendarInfo().DataBindingsForOwners.SetDataBinding(_calendarData, CStr(GetLocalizedText(2454)))
        utvMain.Refresh()
    End Sub

    Private Sub UpdateTimelineThumb()
        utbTimeline.ThumbAppearance.Image = _thumbImage
    End Sub

    Private Function GetOwnedAppointments(owner As Owner) As Appointment()
        Dim owned As New List(Of Appointment)
        For Each a As Appointment In GetCalendarInfo().Appointments
            If a.OwnerKey = owner.Key Then owned.Add(a)
        Next
        Return owned.ToArray()
    End Function

    Private Shared Sub RefreshCalendarData(data As CalendarData)
        data.ClearAppointments()
        data.ResetOwners()
    End Sub

    Private Sub Clear()
        RefreshCalendarData(_calendarData)
        RefreshBindings()
    End Sub

    ''' <summary>
    ''' The dropped groups replace the schedule (the owner is not used: each group gets a swimlane
    ''' of its own). newStartDate gets the earliest start.
    ''' </summary>
    Private Sub CreateGroupedTasks(groups As RowViewGroupCollection, startDate As DateTime?, owner As Owner, ByRef newStartDate As DateTime?)
        RowGroups = groups
        Import(groups, startDate)
        Dim first As Task = Nothing
        If _calendarData.TryGetEarliestAppointment(first) Then
            newStartDate = first.PlannedStartTime
        End If
    End Sub

    ''' <summary>
    ''' One swimlane and one task per group, holding the group's rows. The task starts on the
    ''' earliest value of the task date property among the rows (else at startDate, else today
    ''' 08:00) and ends on the latest value of the swimlane date property (else of the task date
    ''' property; a task with no span lasts 8 hours, as CalendarData's tasks do).
    ''' </summary>
    Private Sub Import(groups As RowViewGroupCollection, startDate As DateTime?)
        If groups Is Nothing Then Return
        Dim startKey As String = GetMovieSettings().GetTags().FirstOrDefault()
        Dim endKey As String = GetMovieSettings().GetLinks().FirstOrDefault()
        For Each group As RowViewGroup In groups
            Dim rows As New RowViewCollection(group.FilteredInRows)
            Dim first As Date, last As Date
            Dim taskStart As Date = If(startDate, Date.Today.AddHours(8))
            Dim taskEnd As Date = taskStart
            If TryGetDateRange(rows, startKey, first, last) Then
                taskStart = first
                taskEnd = last
            End If
            If TryGetDateRange(rows, endKey, first, last) Then taskEnd = last
            If taskEnd <= taskStart Then taskEnd = taskStart.AddHours(8)
            Dim owner As Resource = _calendarData.GetOrCreateResource(group.Name)
            Dim t As Task = _calendarData.AddTimedAppointment(group.Name, owner, taskStart, CInt((taskEnd - taskStart).TotalMinutes))
            t.AddTaskItems(rows, True, False)
        Next
    End Sub

    Private Shared Function TryGetDateRange(rows As RowViewCollection, sourceKey As String, ByRef first As Date, ByRef last As Date) As Boolean
        If String.IsNullOrEmpty(sourceKey) Then Return False
        Dim found As Boolean = False
        For Each row As RowView In rows
            Dim value As DateTimeValue = Nothing
            If row.ModelRow.Helper.TryGetDateTimeValue(sourceKey, value) Then
                If Not found OrElse value.Value < first Then first = value.Value
                If Not found OrElse value.Value > last Then last = value.Value
                found = True
            End If
        Next
        Return found
    End Function

    ''' <summary>
    ''' The dropped rows become one task of 8 hours from startDate in the owner's swimlane, named
    ''' after the row when one row is dropped.
    ''' </summary>
    Private Sub AddTasks(rows As RowViewCollection, startDate As DateTime?, owner As Owner)
        If rows Is Nothing OrElse rows.Count = 0 Then Return
        Dim resource As Resource = _calendarData.Owners.Find(Function(r) r.Key = owner.Key)
        If resource Is Nothing Then
            resource = _calendarData.GetOrCreateResource(DEFAULTRESOURCENAME)
        End If
        Dim name As String = Nothing
        If rows.Count > 1 OrElse Not rows.First.ModelRow.Helper.TryGetString("Name", name) Then
            name = DEFAULTTASKNAME
        End If
        Dim t As Task = _calendarData.AddTimedAppointment(name, resource, If(startDate, Date.Today.AddHours(8)), 480)
        t.AddTaskItems(rows, True, False)
    End Sub

#End Region

#Region "Player and model"

    Private Function GetPlayer() As SingleModelPlayer
        Return _player
    End Function

    Private Function GetModelView() As ModelView
        Return _player.ActiveModelView.ModelView
    End Function

    Private Shared Function ResolveDragDropWrapper(data As IDataObject) As DragDropWrapper
        Return SingleModelPlayer.GetDragDropWrapper(data)
    End Function

    Private Shared Function GetDragRowCollection(d As DragDropWrapper) As RowViewCollection
        Return d.RowCollection
    End Function

    Private Shared Function IsDragRow(d As DragDropWrapper) As Boolean
        Return d.IsRow
    End Function

    Private Shared Function IsDragRowCollection(d As DragDropWrapper) As Boolean
        Return d.IsRowCollection
    End Function

    Private Shared Function GetActorMotherRows(modelView As ModelView, keys As Actor3DKeyCollection) As RowViewCollection
        If keys Is Nothing Then Return Nothing
        Return modelView.GetActor3DMotherRows(keys)
    End Function

    Private Shared Sub ShowRowObjects(scene As palette3DBase, rows As RowViewCollection, render As Boolean)
        scene.ShowObjects(rows, render)
    End Sub

#End Region

#Region "Task item editor"

    Private Shared Function GetTaskItemEditor(c As ControlCMovie) As UltraGrid
        Return c.UltraGridTaskItemEditor
    End Function

    Private Shared Function GetHideObjectsControl(c As ControlCMovie) As UltraCheckEditor
        Return c.uceHideObjects
    End Function

    ''' <summary>
    ''' Shows the task's items in the editor beside the timeline.
    ''' </summary>
    Private Sub BindGridData(grid As UltraGrid, task As Task, dataMember As String)
        grid.SetDataBinding(task, dataMember)
        SplitContainer1.Panel2Collapsed = False
    End Sub

#End Region

End Class
End Namespace
