' Models a schedule task that ties model rows (RowView) to planned and actual time windows and can
' hold child tasks in a linked list. Rows reach a task through a constructor or AddTaskItems.
' AddTaskItems either pools the rows into the task's own row collection or wraps each row in a
' child task, and it can split the planned window evenly among the children. While children exist,
' the four time getters report the first child's values instead of the task's own fields. The
' TryGetItems functions collect rows relative to a given time, and equality, hashing and ordering
' all rest on a sequential id drawn from a shared counter.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports System.ComponentModel
Imports System.Drawing

Namespace Belritro.Simplebim.Editor.Addon.CMovie
<DebuggerDisplay("{DebuggerDisplayValue}")>
Public Class Task
    Implements IComparable(Of Task)

    ''' <summary>
    ''' Shared by all instances: each constructor turns the current value into the new task's id and
    ''' then increments it, so ids run "0", "1", "2" and so on in creation order.
    ''' </summary>
    Private Shared counter As Integer = 0
    Private _name As String
    Private _id As String
    Private _taskType As TaskType
    Private _color As Color
    Private _plannedStartTime As DateTime
    Private _plannedEndTime As DateTime
    Private _actualStartTime As DateTime
    Private _actualEndTime As DateTime
    Private _location As Location
    Private _resource As Resource

    Private _qtoColumn As ColumnView
    Private _idColumn As ColumnView
    ''' <summary>
    ''' Child tasks. Both constructors leave this non-null, which the time getters and the Count
    ''' checks rely on.
    ''' </summary>
    Private _taskItems As LinkedList(Of Task)

    ''' <summary>
    ''' Model rows held directly by this task. Both constructors create it, so later Nothing checks
    ''' on it do not fail here.
    ''' </summary>
    Private _list As RowViewCollection

    ''' <summary>
    ''' Builds a task for a single row with placeholder type, location and resource, a planned
    ''' window of 08:00 to 16:00 today, and both actual times at DateTime.MinValue.
    ''' </summary>
    Public Sub New(name As String, rowview As RowView)
        MyBase.New()
        _name = name
        _id = counter.ToString
        counter += 1

        _taskType = New TaskType("Tasktype from selected Schedule", ControlCMovie.DEFAULTCOLOR)
        _color = Color.Empty
        _plannedStartTime = DateTime.Today.AddHours(8)
        _plannedEndTime = DateTime.Today.AddHours(16)
        _actualStartTime = DateTime.MinValue
        _actualEndTime = DateTime.MinValue

        _location = New Location("Location from selected Schedule", ControlCMovie.DEFAULTCOLOR)
        _resource = New Resource("Resource from selected Schedule", New ResourceType("Table", String.Empty, ControlCMovie.DEFAULTCOLOR), ControlCMovie.DEFAULTCOLOR)
        _qtoColumn = Nothing
        _taskItems = New LinkedList(Of Task)()

        _list = New RowViewCollection
        _list.Add(rowview)
    End Sub

    ''' <summary>
    ''' Takes every value from the caller but starts with an empty row collection. A Nothing
    ''' taskItems is replaced by an empty list.
    ''' </summary>
    Public Sub New(name As String, taskType As TaskType, color As Color, plannedStartTime As DateTime, plannedEndTime As DateTime, actualStartTime As DateTime, actualEndTime As DateTime, location As Location, resource As Resource, qtoColumn As ColumnView, taskItems As LinkedList(Of Task))
        MyBase.New()
        _name = name
        _id = counter.ToString
        counter += 1

        _taskType = taskType
        _color = color
        _plannedStartTime = plannedStartTime
        _plannedEndTime = plannedEndTime
        _actualStartTime = actualStartTime
        _actualEndTime = actualEndTime

        _location = location
        _resource = resource
        _qtoColumn = qtoColumn
        If taskItems IsNot Nothing
            _taskItems = taskItems
        Else
            _taskItems = New LinkedList(Of Task)
        End If

        _list = New RowViewCollection
    End Sub

    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(value As String)
            _name = value
        End Set
    End Property

    Public Property TaskType() As TaskType
        Get
            Return _taskType
        End Get
        Set(value As TaskType)
            _taskType = value
        End Set
    End Property

    Public Property Color() As Color
        Get
            Return _color
        End Get
        Set(value As Color)
            _color = Value
        End Set
    End Property

    <DisplayName("Planned Start Time")>
    Public Property PlannedStartTime() As DateTime
        Get
            ' With children, this returns the first child's own field rather than this task's. The
            ' setter still writes this task's field, so a value set here is not read back while
            ' children exist.
            If _taskItems.Count > 0 Then
                Return _taskItems.First.Value._plannedStartTime
            End If
            Return _plannedStartTime
        End Get
        Set(value As DateTime)
            _plannedStartTime = value
        End Set
    End Property

    <DisplayName("Planned End Time")>
    Public Property PlannedEndTime() As DateTime
        Get
            ' Also reads the first child. After CalculateEvenTimeDistribution over 08:00 to 16:00
            ' with three children, this reports 10:40, which is the first child's end.
            If _taskItems.Count > 0 Then
                Return _taskItems.First.Value._plannedEndTime
            End If
            Return _plannedEndTime
        End Get
        Set(value As DateTime)
            _plannedEndTime = value
        End Set
    End Property

    <DisplayName("Actual Start Time")>
    Public Property ActualStartTime() As DateTime
        Get
            ' Same first-child delegation as the planned times.
            If _taskItems.Count > 0 Then
                Return _taskItems.First.Value._actualStartTime
            End If
            Return _actualStartTime
        End Get
        Set(value As DateTime)
            _actualStartTime = value
        End Set
    End Property

    <DisplayName("Actual End Time")>
    Public Property ActualEndTime() As DateTime
        Get
            If _taskItems.Count > 0 Then
                Return _taskItems.First.Value._actualEndTime
            End If
            Return _actualEndTime
        End Get
        Set(value As DateTime)
            _actualEndTime = value
        End Set
    End Property

    Public Property Location() As Location
        Get
            Return _location
        End Get
        Set(value As Location)
            _location = value
        End Set
    End Property

    Public Property Resource() As Resource
        Get
            Return _resource
        End Get
        Set(value As Resource)
            _resource = value
        End Set
    End Property

    Public Property QtoColumn() As ColumnView
        Get
            Return _qtoColumn
        End Get
        Set(value As ColumnView)
            _qtoColumn = value
        End Set
    End Property

    Public Property TaskItems() As LinkedList(Of Task)
        Get
            Return _taskItems
        End Get
        Set
            _taskItems = Value
        End Set
    End Property

    <DisplayName("Object Class")>
    Public ReadOnly Property ObjectClass As String
        Get
            ' A task with zero rows also reports "multiple".
            If _list IsNot Nothing AndAlso _list.Count = 1 Then
                Return _list.First.Table.Name
            End If
            Return "multiple"
        End Get
    End Property
    <DisplayName("Property")>
    Public ReadOnly Property IdentificationPropertyValue As String
        Get
            ' Yields a value only when an id column is set, the task has exactly one row, and that
            ' row holds a string under the column's key. Otherwise the result is empty.
            If _idColumn IsNot Nothing Then
                Dim value As String = String.Empty
                If _list IsNot Nothing AndAlso _list.Count = 1 Then
                    If _list.First.ModelRow.Helper.TryGetString(_idColumn.Key, value) Then
                        Return value
                    End If
                End If
                Return String.Empty
            End If
            Return String.Empty
        End Get
    End Property

    Public Property TaskItemsBinding() As BindingList(Of Task)
        Get
            ' Builds a new snapshot on every get, so adding to or removing from the returned list
            ' does not change _taskItems.
            Dim b As BindingList(Of Task) = New BindingList(Of Task)
            For Each item As Task In _taskItems
                b.Add(item)
            Next
            Return b
        End Get
        Set(value As BindingList(Of Task))

        End Set
    End Property

    Public Property OwnerKey As String
        Get
            ' Forwards straight to the resource, so a task built with a Nothing resource throws
            ' here.
            Return _resource.Key
        End Get
        Set(value As String)
            _resource.Key = value
        End Set
    End Property

    ''' <summary>
    ''' When group is True, all rows join this task's own collection and no child is created.
    ''' Otherwise each row becomes a child named from its "Name" string, or "Unnamed" if it has
    ''' none. evenTimeSpan then re-spreads the planned window over all children, including ones
    ''' added earlier.
    ''' </summary>
    Public Sub AddTaskItems(rows As IEnumerable(Of RowView), group As Boolean, evenTimeSpan As Boolean)
        If group Then
            _list.Add(rows)
        Else
            For Each row As RowView In rows
                Dim itemName As String = String.Empty
                If Not row.ModelRow.Helper.TryGetString("Name", itemName) Then
                    itemName = "Unnamed"
                End If
                ' The child comes from the single-row constructor, so it keeps 08:00 to 16:00
                ' today unless a redistribution follows.
                _taskItems.AddLast(New Task(itemName, row))
            Next
        End If
        If evenTimeSpan Then
            If _taskItems.Count > 0 Then
                CalculateEvenTimeDistribution()
            End If
        End If
    End Sub

    Public Function GetRowViews() As RowViewCollection
        Return _list
    End Function

    Public Sub CalculateEvenTimeDistribution()
        If _taskItems.First IsNot Nothing Then
            Dim first As LinkedListNode(Of Task) = _taskItems.First
            Dim last As LinkedListNode(Of Task) = _taskItems.Last
            Dim node As LinkedListNode(Of Task) = first
            ' Reads this task's own fields, not the delegating getters. For example, 08:00 to
            ' 16:00 with three children gives 8/3 ≈ 2.667 hours each: 08:00–10:40, 10:40–13:20 and
            ' 13:20–16:00.
            Dim timespan As Double = (_plannedEndTime - _plannedStartTime).TotalHours / _taskItems.Count
            Dim currentStart As DateTime = _plannedStartTime
            While node IsNot Nothing
                node.Value.PlannedStartTime = currentStart
                currentStart = currentStart.AddHours(timespan)
                ' Equals returns False whenever ids differ, so only the node holding the last task
                ' itself matches here. That node gets the exact end time instead of the
                ' accumulated sum, which keeps rounding from shifting the final end.
                If node.Value.Equals(last.Value) Then
                    node.Value.PlannedEndTime = _plannedEndTime
                    Exit While
                Else
                    node.Value.PlannedEndTime = currentStart
                End If
                node = node.Next
            End While
            _taskItems.Last.Value.PlannedEndTime = _plannedEndTime
        End If
    End Sub

    ''' <summary>
    ''' The caller must pass a non-null objects collection. The window test is inclusive at both
    ''' ends and uses the delegating PlannedStartTime but this task's own _plannedEndTime field.
    ''' Each child whose window contains time adds its rows, and then this task's own rows are added
    ''' as well. The result is True whenever objects holds anything, including items it already had
    ''' before the call.
    ''' </summary>
    Public Function TryGetItemsInTime(time As Datetime, ByRef objects As RowViewCollection) As Boolean
        If Not PlannedStartTime > time Then
            'greater or equal PlannedStartTime
            If Not _plannedEndTime < time Then
                'less or equal PlannedEndTime
                If TaskItems.Count > 0 Then
                    For Each item As Task In _taskItems
                        If item.PlannedStartTime > time Then Continue For
                        If item.PlannedEndTime >= time Then
                            objects.Add(item.GetRowViews())
                        End If
                    Next
                    If _list IsNot Nothing Then
                        objects.Add(_list)
                    End If
                Else
                    ' Without children, only this task's own rows are added.
                    objects.Add(GetRowViews())
                End If
            Else
                Return False
            End If
        Else
            Return False
        End If
        If objects.Count > 0 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Works like TryGetItemsInTime but with no end check: the task qualifies once its start is at
    ''' or before time, and so does each child.
    ''' </summary>
    Public Function TryGetItemsStartedBeforeTime(time As Datetime, ByRef objects As RowViewCollection) As Boolean
        If Not PlannedStartTime > time Then
            If TaskItems.Count > 0 Then
                For Each item As Task In _taskItems
                    If item.PlannedStartTime > time Then Continue For
                    objects.Add(item.GetRowViews())
                Next
                If _list IsNot Nothing Then
                    objects.Add(_list)
                End If
            Else
                objects.Add(GetRowViews())
            End If
        Else
            Return False
        End If
        If objects.Count > 0 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Applies the opposite test, where the start must be strictly after time. For example, a task
    ''' starting at 08:00 queried with 08:00 returns False here but True from
    ''' TryGetItemsStartedBeforeTime.
    ''' </summary>
    Public Function TryGetItemsStartingAfterTime(time As Datetime, ByRef objects As RowViewCollection) As Boolean
        If PlannedStartTime > time Then
            If TaskItems.Count > 0 Then
                For Each item As Task In _taskItems
                    If item.PlannedStartTime > time Then
                        objects.Add(item.GetRowViews())
                    End If
                Next
                If _list IsNot Nothing Then
                    objects.Add(_list)
                End If
            Else
                objects.Add(GetRowViews())
            End If
        Else
            Return False
        End If
        If objects.Count > 0 Then
            Return True
        End If
        Return False
    End Function

    Public OverrideS Function GetHashCode() as Integer
        ' Hashes only the id, which agrees with Equals, since Equals fails whenever ids differ.
        Return _id.GetHashCode
    end function

    ''' <summary>
    ''' Besides the id, this compares name, type, the planned times through the delegating getters,
    ''' location and resource. Actual times, color, rows and children take no part in the
    ''' comparison.
    ''' </summary>
    Public OverrideS Function Equals(obj as object) as Boolean
        If obj is nothing Then Return False
        If TypeOf obj is Task Then
            With CType(obj, Task)
                If Not _id = ._id then Return False
                If Not Name = .Name then Return False
                If Not TaskType.Equals(.TaskType) then Return False
                If Not PlannedStartTime.Equals(.PlannedStartTime) then Return False
                If Not PlannedEndTime.Equals(.PlannedEndTime) then Return False
                If Not Location.Equals(.Location) then Return False
                If Not Resource.Equals(.Resource) then Return False
                Return true
            End With
        End If
        Return false
    End Function

    Public Function CompareTo(ByVal other As Task) As Integer Implements IComparable(Of Task).CompareTo

        ' Orders by the id text rather than its numeric value, so the task with id "10" sorts
        ' before the one with id "2".
        Return _id.CompareTo(other._id)
    End Function
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public ReadOnly Property DebuggerDisplayValue() as string
        get
            ' Catches exceptions from the time getters so that the debugger shows the message
            ' instead of failing.
            try
                Return $"{Name}  [{PlannedStartTime}:{PlannedEndTime}]"
            Catch e as Exception
                Return e.Message
            End Try

        end get
    end Property

End Class
End Namespace
