' Stand-in for the control vendor's status bar (Infragistics.Win.UltraWinStatusBar), built on
' StatusStrip: each panel is shown by the ToolStrip item that does its job (label, progress bar,
' button, check button or hosted control); a bar without panels shows its own Text on a label.
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinStatusBar
    Public Enum PanelStyle
        Text
        AutoStatusText
        Button
        StateButton
        Progress
        KeyState
        [Date]
        Time
        Control
        ControlContainer
        Spacer
    End Enum
    Public Enum PanelSizingMode
        Fixed
        Adjustable
        Automatic
        Spring
    End Enum
    Public Enum ViewStyle
        [Default]
        Standard
        Office2007
        Office2010
    End Enum

    Public Class UIElementMargins
        Public Sub New(left As Integer, top As Integer, right As Integer, bottom As Integer)
            Me.Left = left : Me.Top = top : Me.Right = right : Me.Bottom = bottom
        End Sub
        Public Property Left As Integer
        Public Property Top As Integer
        Public Property Right As Integer
        Public Property Bottom As Integer
    End Class

    Public Class ProgressBarInfo
        Friend Panel As UltraStatusPanel
        Private _value As Integer, _min As Integer, _max As Integer = 100
        ''' <summary>
        ''' Style and Label are stored but never reach the progress item, so no label text is drawn
        ''' on the bar, unlike the vendor's progress panel, which shows its label.
        ''' </summary>
        Public Property Style As UltraWinProgressBar.ProgressBarStyle
        Public Property Label As String
        Public Property Value As Integer
            Get
                Return _value
            End Get
            Set(v As Integer)
                _value = v
                Panel?.Sync()
            End Set
        End Property
        Public Property Minimum As Integer
            Get
                Return _min
            End Get
            Set(v As Integer)
                _min = v
                Panel?.Sync()
            End Set
        End Property
        Public Property Maximum As Integer
            Get
                Return _max
            End Get
            Set(v As Integer)
                _max = v
                Panel?.Sync()
            End Set
        End Property
    End Class

    Public Class UltraStatusPanel
        Friend Bar As UltraStatusBar
        Friend Item As ToolStripItem
        Private _text As String = "", _visible As Boolean = True, _enabled As Boolean = True, _checked As Boolean
        Private _style As PanelStyle, _control As Control, _width As Integer = 100
        Public Sub New()
            ProgressBarInfo = New ProgressBarInfo With {.Panel = Me}
        End Sub
        Public Property Key As String
        Public Property Tag As Object
        Public Property Appearance As New Appearance
        Public Property BorderStyle As UIElementBorderStyle
        Public Property SizingMode As PanelSizingMode
        ''' <summary>
        ''' MinWidth, WrapText, BorderStyle and Padding are stored only and never applied to the
        ''' item, whereas the vendor's panel uses them in its layout and drawing.
        ''' </summary>
        Public Property MinWidth As Integer
        Public Property WrapText As DefaultableBoolean
        Public Property Padding As Size
        Public Property ToolTipText As String
        Public Property ForceApplyResources As String
        Public ReadOnly Property ProgressBarInfo As ProgressBarInfo
        Public ReadOnly Property Index As Integer
            Get
                Return If(Bar Is Nothing, -1, Bar.Panels.IndexOf(Me))
            End Get
        End Property
        Public Property Style As PanelStyle
            Get
                Return _style
            End Get
            Set(v As PanelStyle)
                _style = v
                Bar?.Build()
            End Set
        End Property
        Public Property Control As Control
            Get
                Return _control
            End Get
            Set(v As Control)
                _control = v
                Bar?.Build()
            End Set
        End Property
        Public Property Text As String
            Get
                Return _text
            End Get
            Set(v As String)
                _text = If(v, "")
                Sync()
            End Set
        End Property
        Public Property Width As Integer
            Get
                Return _width
            End Get
            Set(v As Integer)
                _width = v
                Sync()
            End Set
        End Property
        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(v As Boolean)
                _visible = v
                Sync()
            End Set
        End Property
        Public Property Enabled As Boolean
            Get
                Return _enabled
            End Get
            Set(v As Boolean)
                _enabled = v
                Sync()
            End Set
        End Property
        Public Property Checked As Boolean
            Get
                Return _checked
            End Get
            Set(v As Boolean)
                _checked = v
                Sync()
            End Set
        End Property
        ''' <summary>The panel's place on the bar; Nothing until the bar shows it.</summary>
        Public ReadOnly Property UIElement As UIElement
            Get
                If Item Is Nothing OrElse Bar Is Nothing OrElse Not Bar.IsHandleCreated Then Return Nothing
                Return New UIElement(Bar, Item.Bounds)
            End Get
        End Property

        Friend Function CreateItem() As ToolStripItem
            Select Case _style
                Case PanelStyle.Progress : Item = New ToolStripProgressBar()
                Case PanelStyle.Button : Item = New ToolStripButton()
                Case PanelStyle.StateButton : Item = New ToolStripButton()
                Case PanelStyle.Control, PanelStyle.ControlContainer : Item = New ToolStripControlHost(If(_control, New Control()))
                Case Else : Item = New ToolStripStatusLabel()
            End Select
            Item.Tag = Me
            Item.AutoSize = SizingMode <> PanelSizingMode.Fixed AndAlso SizingMode <> PanelSizingMode.Adjustable
            If TypeOf Item Is ToolStripStatusLabel Then DirectCast(Item, ToolStripStatusLabel).Spring = (SizingMode = PanelSizingMode.Spring)
            ' Only the fore color and image of the panel's Appearance are applied; its other
            ' appearance settings are ignored here, unlike the vendor's panel, which draws with
            ' them.
            If Not Appearance.ForeColor.IsEmpty Then Item.ForeColor = Appearance.ForeColor
            Item.Image = TryCast(Appearance.Image, Image)
            Sync()
            Return Item
        End Function

        Friend Sub Sync()
            If Item Is Nothing Then Return
            Select Case _style
                Case PanelStyle.Progress
                    Dim p = DirectCast(Item, ToolStripProgressBar)
                    p.Minimum = ProgressBarInfo.Minimum : p.Maximum = Math.Max(ProgressBarInfo.Minimum, ProgressBarInfo.Maximum)
                    p.Value = Math.Min(p.Maximum, Math.Max(p.Minimum, ProgressBarInfo.Value))
                Case PanelStyle.Control, PanelStyle.ControlContainer
                    ' The hosted control keeps its own text.
                Case PanelStyle.KeyState, PanelStyle.Date, PanelStyle.Time
                    Item.Text = If(_text <> "", _text, If(_style = PanelStyle.Date, Date.Today.ToShortDateString(), If(_style = PanelStyle.Time, Date.Now.ToShortTimeString(), "")))
                Case Else
                    Item.Text = _text
            End Select
            If TypeOf Item Is ToolStripButton Then DirectCast(Item, ToolStripButton).Checked = _checked
            If Not Item.AutoSize Then Item.Width = _width
            Item.Visible = _visible
            Item.Enabled = _enabled
            Item.ToolTipText = ToolTipText
        End Sub
    End Class

    Public Class UltraStatusPanelsCollection
        Inherits KeyedItems(Of UltraStatusPanel)
        Private ReadOnly _bar As UltraStatusBar
        Friend Sub New(bar As UltraStatusBar)
            MyBase.New(Function(x) x.Key)
            _bar = bar
        End Sub
        Public Overloads Function Add(key As String, Optional style As PanelStyle = PanelStyle.Text) As UltraStatusPanel
            Dim p As New UltraStatusPanel With {.Key = key, .Style = style}
            Add(p)
            Return p
        End Function
        Protected Overrides Sub InsertItem(index As Integer, item As UltraStatusPanel)
            MyBase.InsertItem(index, item)
            item.Bar = _bar
            _bar.Build()
        End Sub
        Protected Overrides Sub RemoveItem(index As Integer)
            Me(index).Bar = Nothing
            MyBase.RemoveItem(index)
            _bar.Build()
        End Sub
        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            _bar.Build()
        End Sub
    End Class

    Public Class PanelEventArgs
        Inherits EventArgs
        Public Sub New(panel As UltraStatusPanel)
            Me.Panel = panel
        End Sub
        Public ReadOnly Property Panel As UltraStatusPanel
    End Class

    Public Class PanelClickEventArgs
        Inherits PanelEventArgs
        Public Sub New(panel As UltraStatusPanel, button As MouseButtons)
            MyBase.New(panel)
            Me.Button = button
        End Sub
        Public ReadOnly Property Button As MouseButtons
    End Class

    Public Delegate Sub PanelClickEventHandler(sender As Object, e As PanelClickEventArgs)
    Public Delegate Sub PanelEventHandler(sender As Object, e As PanelEventArgs)

    Public Class UltraStatusBar
        Inherits StatusStrip
        Implements ISupportInitialize
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
        Public Sub New()
            Panels = New UltraStatusPanelsCollection(Me)
            Build()
        End Sub
        Public ReadOnly Property Panels As UltraStatusPanelsCollection
        Public Property Appearance As New Appearance
        ''' <summary>
        ''' These style settings (app styling, style set, view style, border, wrap, size grip) are
        ''' stored only, so the bar keeps the StatusStrip look, unlike the vendor's bar, which draws
        ''' by them.
        ''' </summary>
        Public Property UseAppStyling As Boolean = True
        Public Property StyleSetName As String
        Public Property UseOsThemes As DefaultableBoolean
        Public Property ViewStyle As ViewStyle
        Public Property BorderStyle As UIElementBorderStyle
        Public Property WrapText As Boolean
        Public Property SizeGripVisible As DefaultableBoolean
        Public Property StyleLibraryName As String
        Public Event PanelClick As PanelClickEventHandler

        ''' <summary>Clears the text of every panel.</summary>
        Public Sub Clear()
            For Each p In Panels
                p.Text = String.Empty
            Next
        End Sub
        Public Event ButtonClick As PanelEventHandler

        Friend Sub Build()
            Items.Clear()
            For Each p In Panels
                Items.Add(p.CreateItem())
            Next
            If Panels.Count = 0 Then Items.Add(New ToolStripStatusLabel(Text) With {.Spring = True, .TextAlign = ContentAlignment.MiddleLeft})
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            If Panels.Count = 0 Then Build()
        End Sub

        Protected Overrides Sub OnItemClicked(e As ToolStripItemClickedEventArgs)
            MyBase.OnItemClicked(e)
            Dim p = TryCast(e.ClickedItem.Tag, UltraStatusPanel)
            If p Is Nothing Then Return
            If p.Style = PanelStyle.StateButton Then p.Checked = Not p.Checked
            ' The button is always reported as Left, whatever was pressed, whereas the vendor's
            ' event args carry the mouse button actually used.
            RaiseEvent PanelClick(Me, New PanelClickEventArgs(p, MouseButtons.Left))
            If p.Style = PanelStyle.Button OrElse p.Style = PanelStyle.StateButton Then RaiseEvent ButtonClick(Me, New PanelEventArgs(p))
        End Sub
    End Class
End Namespace
