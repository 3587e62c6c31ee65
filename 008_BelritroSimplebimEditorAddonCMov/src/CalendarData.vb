' Keeps an in-memory schedule of tasks, resources, task types, locations and resource types, with
' default entries that new tasks use for their type, location and owner. Initialize must run
' first, because every collection is created there and the defaults are registered through the
' same lookup methods other callers use. Tasks are added either in a fixed 08:00–16:00 slot today
' or with an explicit start and length, all in DEFAULTCOLOR. Queries then pick the tasks active at
' a moment, the earliest start or the latest end.
Imports System.Drawing
Imports Belritro.Simplebim.Developer.Desktop
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView

Namespace Belritro.Simplebim.Editor.Addon.CMovie
Public Class CalendarData
    Public Const DEFAULTTASKNAME As String = "Default Task"
    Public Const DEFAULTRESOURCENAME As String = "Default Resource"
    Public Const DEFAULTLOCATIONNAME As String = "Default Location"
    Public Const DEFAULTRESOURCETYPENAME As String = "Default Resource Type"
    Public Const DEFAULTTASKTYPENAME As String = "Default Task Type"

    ''' <summary>
    ''' Shared and writable, so a change affects only objects built afterwards, in every
    ''' CalendarData instance.
    ''' </summary>
    Public Shared DEFAULTCOLOR As Color = Color.AliceBlue

    Dim _defaultResourceType As ResourceType
    Dim _defaultResource As Resource
    Dim _defaultTaskType As TaskType
    Dim _defaultLocation As Location

    Private _appointments As List(Of Task)
    Private _owners As List(Of Resource)
    Private _taskTypes As Dictionary(Of String, TaskType)
    Private _locations As Dictionary(Of String, Location)
    Private _resourceTypes As Dictionary(Of String, ResourceType)

    ''' <summary>
    ''' Creates the collections and the default resource, resource type, location and task type.
    ''' </summary>
    Private Sub InitializeData()
        _appointments = New List(Of Task)()
        _owners = New List(Of Resource)()
        _resourceTypes = New Dictionary(Of String, ResourceType)
        _taskTypes = New Dictionary(Of String, TaskType)
        _locations = New Dictionary(Of String, Location)
        ' The resource type must exist before the default resource, since GetOrCreateResource
        ' passes _defaultResourceType to the new Resource; swapping these lines would give the
        ' default resource a Nothing type.
        _defaultResourceType = GetOrCreateResourceType(DEFAULTRESOURCETYPENAME)
        ' On this first call Owners is empty, so a new resource is created, and the Remove inside
        ' finds nothing to drop because _defaultResource is still Nothing.
        _defaultResource = GetOrCreateResource(DEFAULTRESOURCENAME)
        _defaultLocation = GetOrCreateLocation(DEFAULTLOCATIONNAME)
        _defaultTaskType = GetOrCreateTaskType(DEFAULTTASKTYPENAME)
    End Sub

    Friend Sub Initialize()
        InitializeData()
    End Sub

    Public Property Appointments As List(Of Task)
        Get
            Return _appointments
        End Get
        Set(value As List(Of Task))
            _appointments = value
        End Set
    End Property

    Friend Sub ClearAppointments()
        Appointments.Clear()
    End Sub

    Friend Sub AddAppointment(a As Task)
        If Not Appointments.Contains(a) Then Appointments.Add(a)
    End Sub

    ''' <summary>
    ''' Places a new task for today within the task collection of the calendar, using the default task type, location and owner.
    ''' </summary>
    ''' <param name="taskName">The name of the new task</param>
    ''' <returns>The new task, or Nothing if the collection already contains it</returns>
    Friend Function GetOrCreateAppointment(taskName As String) As Task
        ' Start and end are today at 08:00 and 16:00. Whether a repeated name is caught depends on
        ' how Task defines equality.
        Dim t As New Task(taskName, _defaultTaskType, DEFAULTCOLOR, Date.Today.AddHours(8), Date.Today.AddHours(16), Nothing, Nothing, _defaultLocation, _defaultResource, Nothing, Nothing)
        If Not Appointments.Contains(t) Then
            Appointments.Add(t)
            GetOrCreateAppointment = t
        Else
            GetOrCreateAppointment = Nothing
        End If
    End Function

    Friend Function AddTimedAppointment(taskName As String, owner As Resource, newDate As Date, durationInMinutes As Integer) As Task
        ' End is start plus the given minutes, so 09:30 with 90 gives 11:00.
        Dim t As New Task(taskName, _defaultTaskType, DEFAULTCOLOR, newDate, newDate.AddMinutes(durationInMinutes), Nothing, Nothing, _defaultLocation, owner, Nothing, Nothing)
        If Not Appointments.Contains(t) Then
            Appointments.Add(t)
            AddTimedAppointment = t
        Else
            AddTimedAppointment = Nothing
        End If
    End Function

    ''' <summary>
    ''' Names are matched with the dictionary's default case-sensitive comparison. When the name is
    ''' already registered this returns Nothing, not the stored instance.
    ''' </summary>
    Friend Function GetOrCreateTaskType(taskTypeName As String) As TaskType
        If Not _taskTypes.ContainsKey(taskTypeName) Then
            Dim c As New TaskType(taskTypeName, DEFAULTCOLOR)
            Call _taskTypes.Add(taskTypeName, c)
            GetOrCreateTaskType = c
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Appends to the caller's list without clearing it, adding each task not in filter whose
    ''' planned span covers d at both ends inclusively; a task from 08:00 to 16:00 matches d =
    ''' 16:00. Returns True whenever subset ends non-empty, counting entries it already held. filter
    ''' must not be Nothing.
    ''' </summary>
    Friend Function CollectAppointmentsAt(d As Date, filter As HashSet(Of Task), ByRef subset As List(Of Task)) As Boolean
        For Each a As Task In _appointments
            If Not filter.Contains(a) Then
                If a.PlannedStartTime <= d Then
                    If a.PlannedEndTime >= d Then
                        subset.Add(a)
                    End If
                End If
            End If
        Next

        If subset.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Get the earliest appointment
    ''' </summary>
    Friend Function TryGetEarliestAppointment(ByRef appointment As Task) As Boolean
        ' The strict comparison keeps the first-listed task on ties; on an empty list the ByRef
        ' argument is left unchanged.
        Dim subset As Task = Nothing

        For Each task As Task In _appointments
            If subset IsNot Nothing Then
                If task.PlannedStartTime < subset.PlannedStartTime Then
                    subset = task
                End If
            Else
                subset = task 'if subset is empty
            End If
        Next

        If subset Is Nothing Then
            Return False
        Else
            appointment = subset
            Return True
        End If
    End Function

    ''' <summary>
    ''' Chooses by PlannedEndTime rather than start, so the result can differ from the task that
    ''' starts last; ties keep the first-listed task.
    ''' </summary>
    Friend Function TryGetLatestAppointment(ByRef appointment As Task) As Boolean
        Dim subset As Task = Nothing

        For Each task As Task In _appointments
            If subset Is Nothing Then
                subset = task
            Else
                If task.PlannedEndTime > subset.PlannedEndTime Then
                    subset = task
                End If
            End If
        Next

        If subset Is Nothing Then
            Return False
        Else
            appointment = subset
            Return True
        End If
    End Function

    '========================================================================
    ' Resource Collection
    '========================================================================
    Public Property Owners As List(Of Resource)
        Get
            Return _owners
        End Get
        Set(value As List(Of Resource))
            _owners = value
        End Set
    End Property

    ''' <summary>
    ''' After clearing, the default is rebuilt as a new Resource object and becomes the only owner.
    ''' </summary>
    Friend Sub ResetOwners()
        Owners.Clear()
        _defaultResource = GetOrCreateResource(DEFAULTRESOURCENAME)
    End Sub

    Friend Sub AddOwner(r As Resource)
        If Not Owners.Contains(r) Then Owners.Add(r)
    End Sub

    ''' <summary>
    ''' Names match case-insensitively under the current culture, unlike the dictionary-backed
    ''' lookups. Creating any new resource also removes the default resource from Owners, while
    ''' _defaultResource still points to it for new appointments.
    ''' </summary>
    Friend Function GetOrCreateResource(resourceName As String) As Resource
        For Each r As Resource In Owners
            If r.Name.Equals(resourceName, StringComparison.CurrentCultureIgnoreCase) Then
                Return r
            End If
        Next

        Dim newOwner As New Resource(resourceName, _defaultResourceType, DEFAULTCOLOR)
        Owners.Add(newOwner)
        Owners.Remove(_defaultResource)
        Return newOwner
    End Function


    Friend Function GetOrCreateResourceType(resourceTypeName As String) As ResourceType
        If Not _resourceTypes.ContainsKey(resourceTypeName) Then
            Dim r As New ResourceType(resourceTypeName, String.Empty, DEFAULTCOLOR)
            Call _resourceTypes.Add(resourceTypeName, r)
            Return r
        Else
            Return Nothing
        End If
    End Function

    Friend Function GetOrCreateLocation(locationName As String) As Location
        If Not _locations.ContainsKey(locationName) Then
            Dim l As New Location(locationName, DEFAULTCOLOR)
            Call _locations.Add(locationName, l)
            Return l
        Else
            Return Nothing
        End If
    End Function

End Class
End Namespace
