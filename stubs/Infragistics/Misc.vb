' Stand-in for the control vendor's label, button, panel, splitter, link label, editor, progress bar
' and colour palette controls, each built on the Windows Forms control that does the same job.
Imports Infragistics.Win

Namespace Infragistics.Win
    Public Class UltraControlBase
        Inherits UserControl
        Public Property UseAppStyling As Boolean = True
        Public Property StyleSetName As String
        Public Property UseOsThemes As DefaultableBoolean
    End Class
End Namespace

Namespace Infragistics.Win.Misc
    Public Class UltraLabel
        Inherits Label
        Public Property Appearance As New Appearance
        Public Property UseAppStyling As Boolean = True
        Public Property StyleSetName As String
        Public Property BorderStyleOuter As UIElementBorderStyle
        Public Property WrapText As Boolean = True
        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()
            Appearance.ApplyTo(Me)
        End Sub
    End Class

    Public Class UltraButton
        Inherits Button
        Public Property Appearance As New Appearance
        Public Property UseAppStyling As Boolean = True
        Public Property StyleSetName As String
        Public Property UseOsThemes As DefaultableBoolean
        Public Property ShowFocusRect As Boolean
        Public Property ShowOutline As Boolean
        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()
            Appearance.ApplyTo(Me)
        End Sub
    End Class

    Public Class UltraGroupBox
        Inherits GroupBox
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
        Public Property TreatValueAs As TreatValueAs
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

    Public Enum TreatValueAs
        FormattedText
        Text
    End Enum
End Namespace

Namespace Infragistics.Win.UltraWinEditors
    Public Class UltraTextEditor
        Inherits TextBox
        Public Property Appearance As New Appearance
        Public Property UseAppStyling As Boolean = True
        Public Property StyleSetName As String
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

    Public Class UltraCheckEditor
        Inherits CheckBox
        Public Property Appearance As New Appearance
        Public Property UseAppStyling As Boolean = True
        Public Property StyleSetName As String
        Public Property GlyphInfo As Object
        Public Property BackColorInternal As Color
    End Class

    Public Class UltraComboEditor
        Inherits ComboBox
        Public Property Appearance As New Appearance
        Public Property UseAppStyling As Boolean = True
        Public Property StyleSetName As String
        Public ReadOnly Property Items As New ValueListItemsCollection
        Public Event ValueChanged As EventHandler
        Public Sub New()
            Items.Changed = Sub()
                                MyBase.Items.Clear()
                                MyBase.Items.AddRange(Items.ToArray())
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
        Public Shadows Property Value As Object
            Get
                Return CDbl(MyBase.Value)
            End Get
            Set(v As Object)
                MyBase.Value = Math.Min(Maximum, Math.Max(Minimum, Convert.ToDecimal(v)))
            End Set
        End Property
    End Class

    Public Class UltraDateTimeEditor
        Inherits DateTimePicker
        Public Property Appearance As New Appearance
        Public Property UseAppStyling As Boolean = True
        Public Property StyleSetName As String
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
    End Class

    Public Class UltraColorPicker
        Inherits Button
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

    Public Class UltraTrackBar
        Inherits TrackBar
        Public Property Appearance As New Appearance
        Public Property UseAppStyling As Boolean = True
        Public Property StyleSetName As String
        Public Property ViewStyle As TrackBarViewStyle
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
        Public Property Appearance As New Appearance
        Public Property UseAppStyling As Boolean = True
        Public Property StyleSetName As String
        Public ReadOnly Property Items As New ValueListItemsCollection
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
                Dim r As New RadioButton With {.Text = Items(n).ToString(), .AutoSize = True, .Checked = (n = _index)}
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
        Public Shadows Property Style As ProgressBarStyle
    End Class
End Namespace
