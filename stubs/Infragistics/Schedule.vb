' Stand-in for the control vendor's timeline (Infragistics.Win.UltraWinSchedule): the calendar info
' reads owners and appointments from its bound lists, and the timeline view paints a row per owner
' with a bar per appointment under a header of time columns (header texts pass through the view's
' creation filter).
Imports Infragistics.Win

Namespace Infragistics.Win
    Public Interface IUIElementCreationFilter
        Sub AfterCreateChildElements(parent As UIElement)
        Function BeforeCreateChildElements(parent As UIElement) As Boolean
    End Interface

    Public Class TextUIElement
        Inherits UIElement
        Public Sub New(parent As UIElement, text As String)
            MyBase.New(parent.Control, parent.Rect)
            Me.Text = text
        End Sub
        Public Property Text As String
    End Class
End Namespace

Namespace Infragistics.Win.UltraWinSchedule
    Public Enum DateIntervalUnits
        Days
        Weeks
        Months
        Years
        Week = Weeks
        Month = Months
    End Enum
    Public Enum TimeIntervalUnits
        Minutes
        Hours
    End Enum
    Public Enum ViewStyle
        [Default]
        Standard
        Office2007
    End Enum
    Public Enum TimelineViewAppointmentDragMode
        [Default]
        Move
        Copy
    End Enum
    Public Enum TimelineViewColumnSizing
        [Default]
        Sync
        Free
    End Enum
    Public Enum TimelineViewOwnerSizing
        [Default]
        ColumnsInGroup
    End Enum

    Public MustInherit Class DateTimeInterval
        Public Property LabelText As String
        ''' <summary>The start of the column after the one starting at <paramref name="d"/>.</summary>
        Friend MustOverride Function NextStart(d As Date) As Date
        Friend MustOverride Function Floor(d As Date) As Date
    End Class

    Public Class DateInterval
        Inherits DateTimeInterval
        Public Sub New(interval As Integer, units As DateIntervalUnits)
            Me.Interval = interval
            IntervalUnits = units
        End Sub
        Public Property Interval As Integer
        Public Property IntervalUnits As DateIntervalUnits
        Friend Overrides Function NextStart(d As Date) As Date
            Select Case IntervalUnits
                Case DateIntervalUnits.Days : Return d.AddDays(Interval)
                Case DateIntervalUnits.Weeks : Return d.AddDays(7 * Interval)
                Case DateIntervalUnits.Months : Return d.AddMonths(Interval)
                Case Else : Return d.AddYears(Interval)
            End Select
        End Function
        Friend Overrides Function Floor(d As Date) As Date
            Select Case IntervalUnits
                Case DateIntervalUnits.Days : Return d.Date
                Case DateIntervalUnits.Weeks : Return d.Date.AddDays(-((7 + d.DayOfWeek - Globalization.CultureInfo.CurrentCulture.DateTimeFormat.FirstDayOfWeek) Mod 7))
                Case DateIntervalUnits.Months : Return New Date(d.Year, ((d.Month - 1) \ Interval) * Interval + 1, 1)
                Case Else : Return New Date(d.Year, 1, 1)
            End Select
        End Function
    End Class

    Public Class TimeInterval
        Inherits DateTimeInterval
        Public Sub New(interval As Integer, units As TimeIntervalUnits)
            Me.Interval = interval
            IntervalUnits = units
        End Sub
        Public Property Interval As Integer
        Public Property IntervalUnits As TimeIntervalUnits
        Private ReadOnly Property Span As TimeSpan
            Get
                Return If(IntervalUnits = TimeIntervalUnits.Hours, TimeSpan.FromHours(Interval), TimeSpan.FromMinutes(Interval))
            End Get
        End Property
        Friend Overrides Function NextStart(d As Date) As Date
            Return d + Span
        End Function
        Friend Overrides Function Floor(d As Date) As Date
            Return New Date(d.Ticks - d.Ticks Mod Span.Ticks)
        End Function
    End Class

    Public Class DateTimeRange
        Public Sub New(start As Date, [end] As Date)
            StartDateTime = start
            EndDateTime = [end]
        End Sub
        Public ReadOnly Property StartDateTime As Date
        Public ReadOnly Property EndDateTime As Date
        Public ReadOnly Property Range As TimeSpan
            Get
                Return EndDateTime - StartDateTime
            End Get
        End Property
    End Class

    Public Class Owner
        Public Property Key As String
        Public Property Name As String
        Public Property Visible As Boolean = True
        Public Property BindingListObject As Object
    End Class

    Public Class Appointment
        Public Property Subject As String
        Public Property StartDateTime As Date
        Public Property EndDateTime As Date
        Public Property OwnerKey As String
        Public Property BindingListObject As Object
        Public Property Selected As Boolean
    End Class

    ''' <summary>A bound list and the names of the members read from its items.</summary>
    Public MustInherit Class DataBindingBase
        Private _source As Object, _member As String
        Public Property BindingContextControl As Control
        Public Sub SetDataBinding(dataSource As Object, dataMember As String)
            _source = dataSource
            _member = dataMember
        End Sub
        Friend Iterator Function Items() As IEnumerable(Of Func(Of String, Object))
            If _source Is Nothing Then Return
            Dim list = ListBindingHelper.GetList(_source, _member)
            Dim props = ListBindingHelper.GetListItemProperties(list)
            For Each item In DirectCast(list, IEnumerable)
                Dim it = item
                ' Nothing asks for the item itself.
                Yield Function(name) If(name Is Nothing, it, If(name = "", Nothing, props.Find(name, True)?.GetValue(it)))
            Next
        End Function
    End Class

    Public Class AppointmentsDataBinding
        Inherits DataBindingBase
        Public Property SubjectMember As String
        Public Property StartDateTimeMember As String
        Public Property EndDateTimeMember As String
        Public Property OwnerKeyMember As String
    End Class

    Public Class OwnersDataBinding
        Inherits DataBindingBase
        Public Property NameMember As String
        Public Property KeyMember As String
    End Class

    Public Class OwnersCollection
        Inherits List(Of Owner)
        Public ReadOnly Property UnassignedOwner As New Owner With {.Key = "", .Name = ""}
    End Class

    Public Class UltraCalendarLook
        Inherits Component
        Implements ISupportInitialize
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
        Public Sub New(container As IContainer)
            container?.Add(Me)
        End Sub
        ''' <summary>
        ''' The look's view style is only stored: nothing in this stub reads it, so the timeline
        ''' draws with system colours either way, whereas in Infragistics the view style changes how
        ''' the schedule controls are drawn.
        ''' </summary>
        Public Property ViewStyle As ViewStyle
    End Class

    Public Class UltraCalendarInfo
        Inherits Component
        Implements ISupportInitialize
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
        Private ReadOnly _selected As New HashSet(Of Object)
        Public Sub New(container As IContainer)
            container?.Add(Me)
        End Sub
        Public ReadOnly Property DataBindingsForAppointments As New AppointmentsDataBinding
        Public ReadOnly Property DataBindingsForOwners As New OwnersDataBinding
        Private ReadOnly _owners As New OwnersCollection
        ''' <summary>The bound owners, read afresh, after the unassigned owner.</summary>
        Public ReadOnly Property Owners As OwnersCollection
            Get
                ' Owners are rebuilt from the bound list on every read, so a change made to a
                ' returned Owner, such as setting Visible to False, is lost by the next read; in
                ' Infragistics the collection keeps its Owner objects.
                _owners.Clear()
                _owners.Add(_owners.UnassignedOwner)
                For Each o In DataBindingsForOwners.Items()
                    _owners.Add(New Owner With {.Key = Convert.ToString(o(DataBindingsForOwners.KeyMember)), .Name = Convert.ToString(o(DataBindingsForOwners.NameMember)), .BindingListObject = o(Nothing)})
                Next
                Return _owners
            End Get
        End Property
        ''' <summary>The bound appointments, read afresh.</summary>
        Public ReadOnly Property Appointments As List(Of Appointment)
            Get
                Dim b = DataBindingsForAppointments
                ' Each read builds new Appointment objects, so setting their properties changes
                ' neither the bound rows nor later reads, and only the selection survives, keyed
                ' on the bound item; in Infragistics the collection keeps its appointments.
                Return b.Items().Select(Function(a) New Appointment With {
                    .Subject = Convert.ToString(a(b.SubjectMember)),
                    .StartDateTime = If(TypeOf a(b.StartDateTimeMember) Is Date, CDate(a(b.StartDateTimeMember)), Date.MinValue),
                    .EndDateTime = If(TypeOf a(b.EndDateTimeMember) Is Date, CDate(a(b.EndDateTimeMember)), Date.MinValue),
                    .OwnerKey = Convert.ToString(a(b.OwnerKeyMember)),
                    .BindingListObject = a(Nothing),
                    .Selected = _selected.Contains(a(Nothing))}).ToList()
            End Get
        End Property
        Public ReadOnly Property SelectedAppointments As List(Of Appointment)
            Get
                Return Appointments.Where(Function(a) a.Selected).ToList()
            End Get
        End Property
        Friend Sub SelectOnly(a As Appointment)
            _selected.Clear()
            If a IsNot Nothing Then _selected.Add(a.BindingListObject)
        End Sub
    End Class

    Public Class AppointmentDisplaySettings
        Public Property DisplayLocation As DefaultableBoolean
    End Class

    Public Class ActiveOwnerChangedEventArgs
        Inherits EventArgs
    End Class
    Public Class AfterActiveOwnerChangedEventArgs
        Inherits ActiveOwnerChangedEventArgs
        Public Sub New(newActiveOwner As Owner)
            Me.NewActiveOwner = newActiveOwner
        End Sub
        Public ReadOnly Property NewActiveOwner As Owner
    End Class
    Public Class AppointmentEnteringEditModeEventArgs
        Inherits CancelEventArgs
        Public Property Appointment As Appointment
    End Class

    Public Class UltraTimelineView
        Inherits Control
        Implements ISupportInitialize
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
        Public Event AfterActiveOwnerChanged As EventHandler(Of AfterActiveOwnerChangedEventArgs)
        ''' <summary>Raised on a double click on an appointment (the stand-in edits nothing).</summary>
        Public Event AppointmentEnteringEditMode As EventHandler(Of AppointmentEnteringEditModeEventArgs)
        Protected Overrides Sub OnMouseDoubleClick(e As MouseEventArgs)
            MyBase.OnMouseDoubleClick(e)
            Dim a = AppointmentFromPoint(e.Location)
            If a IsNot Nothing Then RaiseEvent AppointmentEnteringEditMode(Me, New AppointmentEnteringEditModeEventArgs With {.Appointment = a})
        End Sub
        Private Const HeaderHeight As Integer = 20, OwnerWidth As Integer = 120
        Private _start As Date = Date.Today
        Public Sub New()
            DoubleBuffered = True
        End Sub
        Public Property CalendarInfo As UltraCalendarInfo
        Public Property CalendarLook As UltraCalendarLook
        Public Property CreationFilter As IUIElementCreationFilter
        Public Property PrimaryInterval As DateTimeInterval = New DateInterval(1, DateIntervalUnits.Days)
        Public ReadOnly Property AdditionalIntervals As New List(Of DateTimeInterval)
        Public Property ColumnWidth As Integer = 60
        Public Property ActivityHeightResolved As Integer = 20
        ''' <summary>
        ''' Drag mode and resize permission are only stored: this stub has no mouse dragging or
        ''' resizing of bars, which the Infragistics timeline provides.
        ''' </summary>
        Public Property AppointmentDragMode As TimelineViewAppointmentDragMode
        Public Property ColumnSizing As TimelineViewColumnSizing
        Public Property OwnerSizing As TimelineViewOwnerSizing
        Public Property OwnerHeaderTextOrientation As TextOrientationInfo
        Public Property OwnerHeaderAppearance As AppearanceBase = New Appearance
        Public Property MaximumOwnersInView As Integer
        ''' <summary>
        ''' Neither flag is read here: a double click only raises AppointmentEnteringEditMode and no
        ''' dialog opens, while in Infragistics AutoAppointmentDialog shows the appointment dialog.
        ''' </summary>
        Public Property AutoAppointmentDialog As Boolean
        Public Property AutoAppointmentCreate As Boolean
        Public Property AllowAppointmentResize As DefaultableBoolean
        Public ReadOnly Property AppointmentDisplaySettings As New AppointmentDisplaySettings
        Public Property StyleSetName As String

        Private ReadOnly Property Columns As Integer
            Get
                Return Math.Max(1, (Width - OwnerWidth) \ Math.Max(1, ColumnWidth) + 1)
            End Get
        End Property
        Public ReadOnly Property VisibleDateTimeRange As DateTimeRange
            Get
                Dim s = PrimaryInterval.Floor(_start), e = s
                For i = 1 To Columns
                    e = PrimaryInterval.NextStart(e)
                Next
                Return New DateTimeRange(s, e)
            End Get
        End Property
        Public Sub EnsureDateTimeVisible(d As Date)
            Dim r = VisibleDateTimeRange
            If d < r.StartDateTime OrElse d >= r.EndDateTime Then _start = d
            Invalidate()
        End Sub
        ''' <summary>The stand-in places d at the left edge either way.</summary>
        Public Sub EnsureDateTimeVisible(d As Date, scrollToStart As Boolean)
            EnsureDateTimeVisible(d)
        End Sub
        Private Function X(d As Date) As Integer
            Dim s = PrimaryInterval.Floor(_start), n = 0
            While PrimaryInterval.NextStart(s) <= d AndAlso n < 100000
                s = PrimaryInterval.NextStart(s) : n += 1
            End While
            Dim span = (PrimaryInterval.NextStart(s) - s).Ticks
            Return OwnerWidth + n * ColumnWidth + CInt(ColumnWidth * (d - s).Ticks / Math.Max(1, span))
        End Function
        Public Function DateTimeFromPoint(p As Point) As Date
            Dim s = PrimaryInterval.Floor(_start)
            Dim col = Math.Max(0, (p.X - OwnerWidth)) \ Math.Max(1, ColumnWidth)
            For i = 1 To col
                s = PrimaryInterval.NextStart(s)
            Next
            Return s
        End Function
        Private Function VisibleOwners() As List(Of Owner)
            Return If(CalendarInfo Is Nothing, New List(Of Owner), CalendarInfo.Owners.Where(Function(o) o.Visible).ToList())
        End Function
        Public Function OwnerFromPoint(p As Point) As Owner
            Dim i = (p.Y - HeaderHeight) \ (ActivityHeightResolved + 6)
            Dim owners = VisibleOwners()
            Return If(p.Y >= HeaderHeight AndAlso i < owners.Count, owners(i), Nothing)
        End Function
        Private Function Bar(a As Appointment, owners As List(Of Owner)) As Rectangle
            Dim row = owners.FindIndex(Function(o) o.Key = a.OwnerKey)
            If row < 0 Then Return Rectangle.Empty
            Dim x1 = X(a.StartDateTime), x2 = X(a.EndDateTime)
            Return New Rectangle(x1, HeaderHeight + row * (ActivityHeightResolved + 6) + 3, Math.Max(2, x2 - x1), ActivityHeightResolved)
        End Function
        Public Function AppointmentFromPoint(p As Point) As Appointment
            If CalendarInfo Is Nothing Then Return Nothing
            Dim owners = VisibleOwners()
            Return CalendarInfo.Appointments.LastOrDefault(Function(a) Bar(a, owners).Contains(p))
        End Function

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            CalendarInfo?.SelectOnly(AppointmentFromPoint(e.Location))
            Dim o = OwnerFromPoint(e.Location)
            ' The event is raised on each mouse down over an owner's name, even when that owner is
            ' already the active one, and there is no ActiveOwner property; in Infragistics the
            ' event follows a change of the active owner.
            If o IsNot Nothing AndAlso e.X < OwnerWidth Then RaiseEvent AfterActiveOwnerChanged(Me, New AfterActiveOwnerChangedEventArgs(o))
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g = e.Graphics
            Dim s = PrimaryInterval.Floor(_start)
            ' Only the primary interval gets a header row and AdditionalIntervals is never drawn,
            ' and the creation filter is called only through AfterCreateChildElements on column
            ' headers; in Infragistics each additional interval adds a header row and the filter
            ' sees every element.
            For i = 0 To Columns - 1
                Dim n = PrimaryInterval.NextStart(s)
                Dim r As New Rectangle(OwnerWidth + i * ColumnWidth, 0, ColumnWidth, HeaderHeight)
                Dim header As New TimelineView.ColumnHeaderUIElement(Me, r, PrimaryInterval, New DateTimeRange(s, n))
                Dim text As New TextUIElement(header, s.ToShortDateString())
                header.ChildElements.Add(text)
                CreationFilter?.AfterCreateChildElements(header)
                g.DrawRectangle(SystemPens.ControlDark, r)
                TextRenderer.DrawText(g, text.Text, Font, r, ForeColor)
                g.DrawLine(SystemPens.ControlLight, r.Left, HeaderHeight, r.Left, Height)
                s = n
            Next
            Dim owners = VisibleOwners()
            For i = 0 To owners.Count - 1
                Dim y = HeaderHeight + i * (ActivityHeightResolved + 6)
                TextRenderer.DrawText(g, owners(i).Name, Font, New Rectangle(0, y, OwnerWidth, ActivityHeightResolved + 6), ForeColor, TextFormatFlags.VerticalCenter)
                g.DrawLine(SystemPens.ControlLight, 0, y, Width, y)
            Next
            If CalendarInfo Is Nothing Then Return
            For Each a In CalendarInfo.Appointments
                Dim r = Bar(a, owners)
                If r.IsEmpty Then Continue For
                g.FillRectangle(If(a.Selected, SystemBrushes.Highlight, Brushes.LightSteelBlue), r)
                g.DrawRectangle(SystemPens.ControlDarkDark, r)
                TextRenderer.DrawText(g, a.Subject, Font, r, If(a.Selected, SystemColors.HighlightText, ForeColor), TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
            Next
        End Sub
    End Class
End Namespace

Namespace Infragistics.Win.UltraWinSchedule.TimelineView
    Public Class ColumnHeaderUIElement
        Inherits UIElement
        Public Sub New(control As Control, rect As Rectangle, interval As DateTimeInterval, range As DateTimeRange)
            MyBase.New(control, rect)
            DateTimeInterval = interval
            DateTimeRange = range
        End Sub
        Public ReadOnly Property DateTimeInterval As DateTimeInterval
        Public ReadOnly Property DateTimeRange As DateTimeRange
    End Class
End Namespace
