' Stand-in for the control vendor's label, button, panel, splitter, link label, editor, progress bar
' and colour palette controls, each built on the Windows Forms control that does the same job.
Imports Infragistics.Win

Namespace Infragistics.Win
    Public Class UltraControlBase
        Inherits UserControl
        Public Property UseAppStyling As Boolean = True
        Public Property StyleSetName As String
        ''' <summary>
        ''' UseOsThemes, like UseAppStyling and StyleSetName across these controls, is only stored
        ''' and changes nothing that is drawn, whereas the vendor's controls use them to pick their
        ''' theme and style.
        ''' </summary>
        Public Property UseOsThemes As DefaultableBoolean
    End Class
End Namespace

Namespace Infragistics.Win.Misc
    Public Class UltraLabel
        Inherits Label
        Public Property Appearance As New Appearance
        Public Property UseAppStyling As Boolean = True
        Public Property StyleSetName As String
        Public Property ImageSize As Size
        Public Property WrapText As Boolean = True
        ''' <summary>The vendor's padding is a Size: the same space left and right, top and bottom.</summary>
        Public Shadows Property Padding As Size
            Get
                Return New Size(MyBase.Padding.Left, MyBase.Padding.Top)
            End Get
            Set(v As Size)
                MyBase.Padding = New Padding(v.Width, v.Height, v.Width, v.Height)
            End Set
        End Property
        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()
            ' Appearance is applied once, when the control is created, here and in UltraButton, so
            ' later changes to it do not show, whereas the vendor's controls redraw when their
            ' Appearance changes.
            Appearance.ApplyTo(Me)
        End Sub
    End Class

    Public Class UltraButton
        Inherits Button
        Public Property Appearance As New Appearance
        Public Property UseAppStyling As Boolean = True
        Public Property StyleSetName As String
        Public Property UseOsThemes As DefaultableBoolean
        Public Property ImageSize As Size
        ''' <summary>
        ''' UseHotTracking and HotTrackAppearance are only stored, so the button never changes its
        ''' look under the mouse through them, unlike the vendor's button.
        ''' </summary>
        Public Property UseHotTracking As DefaultableBoolean
        Public Property HotTrackAppearance As New Appearance
        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()
            Appearance.ApplyTo(Me)
        End Sub
    End Class

    Public Enum GroupBoxViewStyle
        [Default]
        Office2000
        Office2003
        Office2007
    End Enum

    Public Class UltraGroupBox
        Inherits GroupBox
        Implements ISupportInitialize
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
        ''' <summary>
        ''' ViewStyle is only stored, and the box is drawn as a standard Windows Forms group box
        ''' whatever style the vendor's control would draw.
        ''' </summary>
        Public Property ViewStyle As GroupBoxViewStyle
        Public Property Appearance As New Appearance
        Public Property UseAppStyling As Boolean = True
        Public Property StyleSetName As String
    End Class

    Public Class UltraPanel
        Inherits Panel
        Public Property Appearance As New Appearance
        Public Property UseAppStyling As Boolean = True
        Public Property StyleSetName As String
        ''' <summary>The area that holds the panel's controls: the panel itself.</summary>
        Public ReadOnly Property ClientArea As Panel
            Get
                Return Me
            End Get
        End Property
    End Class

    Public Class UltraSplitter
        Inherits Splitter
        Public Property RestoreExtent As Integer
        Public Property UseAppStyling As Boolean = True
        Public Property StyleSetName As String
    End Class
End Namespace

Namespace Infragistics.Win.FormattedLinkLabel
    ''' <summary>A link label whose value is formatted text (simple tags, &lt;a href&gt; links);
    ''' the tags are dropped and the link texts become the label's links.</summary>
    Public Class UltraFormattedLinkLabel
        Inherits LinkLabel
        Private _value As String = ""
        Public Property Appearance As New Appearance
        Public Property UseAppStyling As Boolean = True
        Public Property StyleSetName As String
        Public Property HitTestNonText As Boolean
        Public ReadOnly Property ButtonsRight As UltraWinEditors.EditorButtonsCollection
        Public Event EditorButtonClick As UltraWinEditors.EditorButtonEventHandler
        Public Sub New()
            ButtonsRight = New UltraWinEditors.EditorButtonsCollection(Me, Sub(b) RaiseEvent EditorButtonClick(Me, New UltraWinEditors.EditorButtonEventArgs(b, Nothing)))
        End Sub
        Public Property WrapText As Boolean = True
        Public Property Value As Object
            Get
                Return _value
            End Get
            Set(v As Object)
                _value = Convert.ToString(v)
                Links.Clear()
                Dim plain As New System.Text.StringBuilder
                For Each m As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(_value, "<a\s[^>]*href=['""]?([^'"" >]*)['""]?[^>]*>(.*?)</a>|<br\s*/?>|<[^>]+>|[^<]+", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    If m.Groups(2).Success Then
                        Dim t = Net.WebUtility.HtmlDecode(m.Groups(2).Value)
                        Links.Add(plain.Length, t.Length, m.Groups(1).Value)
                        plain.Append(t)
                    ElseIf m.Value.StartsWith("<br", StringComparison.OrdinalIgnoreCase) Then
                        plain.AppendLine()
                    ElseIf Not m.Value.StartsWith("<") Then
                        plain.Append(Net.WebUtility.HtmlDecode(m.Value))
                    End If
                Next
                MyBase.Text = plain.ToString()
            End Set
        End Property
        Public Overrides Property Text As String
            Get
                Return MyBase.Text
            End Get
            Set(v As String)
                Value = v
            End Set
        End Property
    End Class
End Namespace

Namespace Infragistics.Win.UltraWinEditors
    ''' <summary>A button beside an editor's text, shown as a small flat button.</summary>
    Public Class EditorButton
        Friend ReadOnly Shown As New Button With {.FlatStyle = FlatStyle.Flat, .Dock = DockStyle.Right, .Width = 18, .TabStop = False}
        Public Sub New()
        End Sub
        Public Sub New(key As String)
            Me.Key = key
            Shown.FlatAppearance.BorderSize = 0
        End Sub
        Public Property Key As String
        Public Property Tag As Object
        Public Property Appearance As New Appearance
        Public Property Enabled As Boolean
            Get
                Return Shown.Enabled
            End Get
            Set(v As Boolean)
                Shown.Enabled = v
            End Set
        End Property
        Public Property Visible As Boolean
            Get
                Return Shown.Visible
            End Get
            Set(v As Boolean)
                Shown.Visible = v
            End Set
        End Property
    End Class

    Public Class EditorButtonEventArgs
        Inherits EventArgs
        Public Sub New(button As EditorButton, context As Object)
            Me.Button = button
            Me.Context = context
        End Sub
        Public ReadOnly Property Button As EditorButton
        Public ReadOnly Property Context As Object
    End Class
    Public Delegate Sub EditorButtonEventHandler(sender As Object, e As EditorButtonEventArgs)

    ''' <summary>The buttons of a control: each added button is shown on it and its click is
    ''' handed to the control's handler.</summary>
    Public Class EditorButtonsCollection
        Inherits KeyedItems(Of EditorButton)
        Private ReadOnly _owner As Control, _click As Action(Of EditorButton)
        Friend Sub New(owner As Control, click As Action(Of EditorButton))
            MyBase.New(Function(x) x.Key)
            _owner = owner
            _click = click
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As EditorButton)
            MyBase.InsertItem(index, item)
            ' The image is read from Appearance only when the button is added, so an image set
            ' afterwards does not show, unlike the vendor's editor buttons.
            item.Shown.Image = TryCast(item.Appearance.Image, Image)
            AddHandler item.Shown.Click, Sub() _click(item)
            _owner.Controls.Add(item.Shown)
        End Sub
        Protected Overrides Sub RemoveItem(index As Integer)
            _owner.Controls.Remove(Me(index).Shown)
            MyBase.RemoveItem(index)
        End Sub
    End Class

    Public Class UltraTextEditor
        Inherits TextBox
        Implements ISupportInitialize
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
        Public Property Appearance As New Appearance
        Public Property UseAppStyling As Boolean = True
        Public Property StyleSetName As String
        ''' <summary>
        ''' NullText is only stored, so an empty editor shows nothing, whereas the vendor's editor
        ''' shows NullText while it holds no value.
        ''' </summary>
        Public Property NullText As String
        Public Property NullTextAppearance As New Appearance
        Public Event ValueChanged As EventHandler
        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            RaiseEvent ValueChanged(Me, e)
        End Sub
        Public Property Value As Object
            Get
                Return Text
            End Get
            Set(v As Object)
                Text = Convert.ToString(v)
            End Set
        End Property
    End Class

    Public Class UltraToggleEditorBase
        Inherits CheckBox
        Implements ISupportInitialize
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class UltraCheckEditor
        Inherits UltraToggleEditorBase
        Public Property Appearance As New Appearance
        Public Property UseAppStyling As Boolean = True
        Public Property StyleSetName As String
        Public Property GlyphInfo As Object
        Public Property BackColorInternal As Color
    End Class

    Public Class UltraComboEditor
        Inherits ComboBox
        Implements ISupportInitialize
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
        Public Property Appearance As New Appearance
        Public Property UseAppStyling As Boolean = True
        Public Property StyleSetName As String
        Public ReadOnly Property Items As New ValueListItemsCollection
        Public Event ValueChanged As EventHandler
        Public Property NullText As String
        ''' <summary>
        ''' ReadOnly and NullText are only stored, so the user can still change the selection,
        ''' unlike the vendor's combo editor when ReadOnly is set.
        ''' </summary>
        Public Property [ReadOnly] As Boolean
        ''' <summary>Ascending or descending sorts the shown items by their text.</summary>
        Public Property SortStyle As ValueListSortStyle
            Get
                Return Items.ValueList.SortStyle
            End Get
            Set(v As ValueListSortStyle)
                Items.ValueList.SortStyle = v
                ' Only Ascending turns on the ComboBox sorting, so Descending leaves the shown
                ' items in the order they were added, whereas the vendor's editor lists them in
                ' descending order.
                Sorted = (v = ValueListSortStyle.Ascending)
            End Set
        End Property
        Public Sub New()
            Items.Changed = Sub()
                                Dim sel = SelectedItem
                                MyBase.Items.Clear()
                                MyBase.Items.AddRange(Items.ToArray())
                                ' The selection stays while its item does; without it the editor is empty.
                                If sel Is Nothing Then Return
                                If MyBase.Items.Contains(sel) Then SelectedItem = sel Else Text = ""
                            End Sub
        End Sub
        Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            RaiseEvent ValueChanged(Me, e)
        End Sub
        Public Property Value As Object
            Get
                Return If(TryCast(SelectedItem, ValueListItem)?.DataValue, SelectedItem)
            End Get
            Set(v As Object)
                SelectedItem = MyBase.Items.Cast(Of Object).FirstOrDefault(Function(i) Equals(If(TryCast(i, ValueListItem)?.DataValue, i), v))
            End Set
        End Property
    End Class

    Public Class UltraNumericEditor
        Inherits NumericUpDown
        Public Property Appearance As New Appearance
        Public Property UseAppStyling As Boolean = True
        Public Property StyleSetName As String
        Public Property MinValue As Object
            Get
                Return Minimum
            End Get
            Set(v As Object)
                Minimum = Convert.ToDecimal(v)
            End Set
        End Property
        Public Property MaxValue As Object
            Get
                Return Maximum
            End Get
            Set(v As Object)
                Maximum = Convert.ToDecimal(v)
            End Set
        End Property
        ''' <summary>The vendor's default range: the whole Integer range.</summary>
        Public Sub New()
            Minimum = Integer.MinValue
            Maximum = Integer.MaxValue
        End Sub
        ''' <summary>Double and Decimal show six decimal places, Integer none.</summary>
        Public Property NumericType As NumericType
            Get
                ' Decimal reads back as Double here, since only the number of decimal places is
                ' kept, unlike the vendor's editor, whose NumericType returns what was set.
                Return If(DecimalPlaces = 0, NumericType.Integer, NumericType.Double)
            End Get
            Set(v As NumericType)
                DecimalPlaces = If(v = NumericType.Integer, 0, 6)
            End Set
        End Property
        ''' <summary>When True, an empty editor holds no value: it shows NullText and Value is DBNull.</summary>
        Public Property Nullable As Boolean
        Public Property NullText As String
        Private _isNull As Boolean
        Public Shadows Property Value As Object
            Get
                If UserEdit Then ValidateEditText()
                If _isNull Then Return DBNull.Value
                Return CDbl(MyBase.Value)
            End Get
            Set(v As Object)
                Dim wasNull = _isNull
                _isNull = Nullable AndAlso (v Is Nothing OrElse v Is DBNull.Value)
                If _isNull Then
                    UpdateEditText()
                    If Not wasNull Then OnValueChanged(EventArgs.Empty)
                    Return
                End If
                Dim d = Math.Min(Maximum, Math.Max(Minimum, Convert.ToDecimal(v)))
                If d <> MyBase.Value Then
                    MyBase.Value = d
                Else
                    UpdateEditText()
                    If wasNull Then OnValueChanged(EventArgs.Empty)
                End If
            End Set
        End Property
        Protected Overrides Sub UpdateEditText()
            If _isNull Then Text = If(NullText, "") Else MyBase.UpdateEditText()
        End Sub
        ''' <summary>Typed text becomes the value; an emptied nullable editor holds none.</summary>
        Protected Overrides Sub ValidateEditText()
            UserEdit = False
            Dim d As Decimal
            If Nullable AndAlso Text.Trim() = "" Then
                Value = Nothing
            ElseIf Decimal.TryParse(Text, d) Then
                Value = d
            End If
            UpdateEditText()
        End Sub
        Public Overrides Sub UpButton()
            If _isNull Then Value = MyBase.Value Else MyBase.UpButton()
        End Sub
        Public Overrides Sub DownButton()
            If _isNull Then Value = MyBase.Value Else MyBase.DownButton()
        End Sub
    End Class
    Public Enum NumericType
        [Integer]
        [Double]
        [Decimal]
    End Enum

    Public Class UltraDateTimeEditor
        Inherits DateTimePicker
        Implements ISupportInitialize
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
        Public Property Appearance As New Appearance
        Public Property UseAppStyling As Boolean = True
        Public Property StyleSetName As String
        ''' <summary>Raised when the editor loses the focus, as editing ends then.</summary>
        Public Event AfterExitEditMode As EventHandler
        Protected Overrides Sub OnLeave(e As EventArgs)
            MyBase.OnLeave(e)
            RaiseEvent AfterExitEditMode(Me, EventArgs.Empty)
        End Sub
        Public Property FormatString As String
        ''' <summary>
        ''' FormatString and MaskInput are only stored, so the picker keeps its own date format,
        ''' whereas the vendor's editor uses them to format and mask its text.
        ''' </summary>
        Public Property MaskInput As String
        Public Property DateTime As Date
            Get
                Return MyBase.Value
            End Get
            Set(value As Date)
                MyBase.Value = value
            End Set
        End Property
        Public Shadows Property Value As Object
            Get
                Return MyBase.Value
            End Get
            Set(v As Object)
                MyBase.Value = Convert.ToDateTime(v)
            End Set
        End Property
    End Class

    Public Class UltraPictureBox
        Inherits PictureBox
        Public Property Appearance As New Appearance
        Public Property UseAppStyling As Boolean = True
        Public Property StyleSetName As String
        Public Property BorderShadowColor As Color
        ''' <summary>
        ''' ScaleImage and BorderShadowColor are only stored, and the image is placed by the
        ''' PictureBox's own SizeMode, whereas the vendor's picture box scales the image by
        ''' ScaleImage.
        ''' </summary>
        Public Property ScaleImage As ScaleImage
    End Class

    Public Class UltraColorPicker
        Inherits Button
        Implements ISupportInitialize
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
        Public Property Appearance As New Appearance
        Public Property UseAppStyling As Boolean = True
        Public Property StyleSetName As String
        Public Event ColorChanged As EventHandler
        Public Property Color As Color
            Get
                Return BackColor
            End Get
            Set(v As Color)
                BackColor = v
                RaiseEvent ColorChanged(Me, EventArgs.Empty)
            End Set
        End Property
        Public Property Value As Object
            Get
                Return Color
            End Get
            Set(v As Object)
                Color = CType(v, Color)
            End Set
        End Property
        Protected Overrides Sub OnClick(e As EventArgs)
            MyBase.OnClick(e)
            Using d As New ColorDialog With {.Color = Color}
                If d.ShowDialog(Me) = DialogResult.OK Then Color = d.Color
            End Using
        End Sub
    End Class

    Public Enum TrackBarViewStyle
        [Default]
        Standard
        Office2007
    End Enum
    Public Enum TickmarkLocation
        None
        TopOrLeft
        BottomOrRight
        Both
    End Enum

    Public Class TickmarkSettings
        Public Property Extent As Integer
        Public Property Frequency As Integer
        Public Property Location As TickmarkLocation
        Public Property TrackOffset As Integer
        Public Property Visible As DefaultableBoolean
    End Class

    Public Enum TrackClickAction
        [Default]
        None
        SmallChange
        LargeChange
        MoveToPoint
    End Enum

    Public Class TrackBarButtonSettings
        Public Property ShowIncrementButtons As DefaultableBoolean
        Public Property ShowMinMaxButtons As DefaultableBoolean
    End Class

    Public Class UltraTrackBar
        Inherits TrackBar
        ''' <summary>
        ''' ThumbAppearance, ButtonSettings, TrackClickAction, TrackThickness, ViewStyle and the
        ''' tick mark settings are only stored, so the control draws and responds as a standard
        ''' Windows Forms track bar, whereas the vendor's track bar uses each of them.
        ''' </summary>
        Public Property ThumbAppearance As AppearanceBase = New Appearance
        Public ReadOnly Property ButtonSettings As New TrackBarButtonSettings
        Public Property TrackClickAction As TrackClickAction
        Public Property TrackThickness As Integer
        Public Property Appearance As New Appearance
        Public Property UseAppStyling As Boolean = True
        Public Property StyleSetName As String
        Public Property ViewStyle As TrackBarViewStyle
        Public Property TickmarkSettingsMajor As New TickmarkSettings
        Public Property MinValue As Integer
            Get
                Return Minimum
            End Get
            Set(v As Integer)
                Minimum = v
            End Set
        End Property
        Public Property MaxValue As Integer
            Get
                Return Maximum
            End Get
            Set(v As Integer)
                Maximum = v
            End Set
        End Property
    End Class

    ''' <summary>Option buttons made from the value list items, laid out in a flow panel.</summary>
    Public Class UltraOptionSet
        Inherits FlowLayoutPanel
        Implements ISupportInitialize
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
        Public Property Appearance As New Appearance
        Public Property UseAppStyling As Boolean = True
        Public Property StyleSetName As String
        Public ReadOnly Property Items As New ValueListItemsCollection
        Public Property BackColorInternal As Color
        ''' <summary>
        ''' BorderStyle is a separate property here and does not reach the panel's own border,
        ''' unlike the vendor's option set, which draws the border it names.
        ''' </summary>
        Public Shadows Property BorderStyle As UIElementBorderStyle
        Public Property ItemSpacingHorizontal As Integer
        Public Property ItemSpacingVertical As Integer
        Public Sub New()
            Items.Changed = Sub() If IsHandleCreated Then Build()
        End Sub
        Public Event ValueChanged As EventHandler
        Private _index As Integer = -1
        Public Property CheckedIndex As Integer
            Get
                Return _index
            End Get
            Set(v As Integer)
                _index = v
                If IsHandleCreated OrElse Controls.Count > 0 Then Build()
                RaiseEvent ValueChanged(Me, EventArgs.Empty)
            End Set
        End Property
        Public ReadOnly Property CheckedItem As ValueListItem
            Get
                Return If(_index >= 0 AndAlso _index < Items.Count, Items(_index), Nothing)
            End Get
        End Property
        Public Property Value As Object
            Get
                Return CheckedItem?.DataValue
            End Get
            Set(v As Object)
                CheckedIndex = Items.ToList().FindIndex(Function(i) Equals(i.DataValue, v))
            End Set
        End Property
        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()
            Build()
        End Sub
        Private Sub Build()
            Controls.Clear()
            For n = 0 To Items.Count - 1
                Dim k = n
                Dim r As New RadioButton With {.Text = Items(n).ToString(), .AutoSize = True, .Checked = (n = _index), .Margin = New Padding(0, 0, ItemSpacingHorizontal, ItemSpacingVertical)}
                AddHandler r.CheckedChanged, Sub() If r.Checked AndAlso _index <> k Then _index = k : RaiseEvent ValueChanged(Me, EventArgs.Empty)
                Controls.Add(r)
            Next
        End Sub
    End Class
End Namespace

Namespace Infragistics.Win.UltraWinProgressBar
    Public Enum ProgressBarStyle
        [Default]
        Segmented
        Continuous
    End Enum
    Public Class UltraProgressBar
        Inherits ProgressBar
        Public Property Appearance As New Appearance
        Public Property UseAppStyling As Boolean = True
        Public Property StyleSetName As String
        ''' <summary>
        ''' Style is only stored and does not change the base ProgressBar.Style, so the bar keeps
        ''' its default look whichever style the vendor's bar would draw.
        ''' </summary>
        Public Shadows Property Style As ProgressBarStyle
    End Class
End Namespace

Namespace Infragistics.Win.UltraColorPalette
    Public Class GridPaletteColumn
        Public Property SpacingBefore As Integer
    End Class
    Public Class GridPaletteRow
        Public Sub New(colors As Color())
            Me.Colors = colors
        End Sub
        Public ReadOnly Property Colors As Color()
        Public Property SpacingBefore As Integer
    End Class

    Public Class UltraPaletteInfo
        Inherits Component
        Implements ISupportInitialize
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
        Public Sub New(container As IContainer)
            container?.Add(Me)
        End Sub
        Public ReadOnly Property Columns As New List(Of GridPaletteColumn)
        Public ReadOnly Property Rows As New List(Of GridPaletteRow)
        Public Property AllowAlpha As DefaultableBoolean
        Public Property ShowColorGrabber As DefaultableBoolean
        Public Property ShowCustomColors As DefaultableBoolean
        Public Property ShowOptionsButton As DefaultableBoolean
        Public Property ShowSecondaryColor As DefaultableBoolean
        Public Property ShowSwapButton As DefaultableBoolean
    End Class

    Public Class ColorChangedEventArgs
        Inherits EventArgs
        Public Sub New(color As Color)
            Me.Color = color
        End Sub
        Public ReadOnly Property Color As Color
    End Class
    Public Delegate Sub ColorChangedEventHandler(sender As Object, e As ColorChangedEventArgs)

    ''' <summary>The palette's rows of colours as swatches; a click picks the colour.</summary>
    Public Class UltraColorPalette
        Inherits Control
        Private _color As Color
        Public Sub New()
            DoubleBuffered = True
        End Sub
        Public Property PaletteInfo As UltraPaletteInfo
        Public Property SecondaryColor As Color
        Public Event ColorChanged As ColorChangedEventHandler
        Public Property Color As Color
            Get
                Return _color
            End Get
            Set(v As Color)
                If v = _color Then Return
                _color = v
                Invalidate()
                RaiseEvent ColorChanged(Me, New ColorChangedEventArgs(v))
            End Set
        End Property
        Private Function Cells() As IEnumerable(Of Tuple(Of Rectangle, Color))
            Dim rows = If(PaletteInfo?.Rows, New List(Of GridPaletteRow))
            If rows.Count = 0 Then Return Enumerable.Empty(Of Tuple(Of Rectangle, Color))()
            Dim cols = rows.Max(Function(r) r.Colors.Length)
            Dim w = Math.Max(1, Width \ Math.Max(1, cols)), h = Math.Max(1, Height \ rows.Count)
            Return rows.SelectMany(Function(r, y) r.Colors.Select(Function(c, x) Tuple.Create(New Rectangle(x * w + 1, y * h + 1, w - 2, h - 2), c)))
        End Function
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            For Each c In Cells()
                Using b As New SolidBrush(c.Item2)
                    e.Graphics.FillRectangle(b, c.Item1)
                End Using
                If c.Item2 = _color Then e.Graphics.DrawRectangle(Pens.Black, c.Item1)
            Next
        End Sub
        Protected Overrides Sub OnMouseClick(e As MouseEventArgs)
            MyBase.OnMouseClick(e)
            Dim hit = Cells().FirstOrDefault(Function(c) c.Item1.Contains(e.Location))
            If hit IsNot Nothing Then Color = hit.Item2
        End Sub
        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            Invalidate()
        End Sub
    End Class
End Namespace

Namespace Infragistics.Win.UltraMessageBox
    Public Enum MessageBoxStyle
        [Default]
        Standard
        Vista
    End Enum
    Public Class UltraMessageBoxInfo
        Public Property Style As MessageBoxStyle
        Public Property Buttons As MessageBoxButtons
        Public Property Icon As MessageBoxIcon
        Public Property Caption As String
        Public Property Header As String
        Public Property Text As String
        Public Property Footer As String
        Public Property Owner As IWin32Window
    End Class
    ''' <summary>Shows the box with MessageBox; the header goes above the text.</summary>
    Public Class UltraMessageBoxManager
        Inherits Component
        Public Property EnableSounds As DefaultableBoolean
        Public Function ShowMessageBox(info As UltraMessageBoxInfo) As DialogResult
            Dim text = String.Join(vbCrLf & vbCrLf, {info.Header, info.Text, info.Footer}.Where(Function(s) Not String.IsNullOrEmpty(s)))
            Return MessageBox.Show(info.Owner, text, info.Caption, info.Buttons, info.Icon)
        End Function
    End Class
End Namespace
