' Stand-in for the control vendor's Infragistics.Win base namespace: appearances, value lists, UI
' elements and the settings enums the designer files set. Appearances are applied to the Windows
' Forms controls that stand in for the vendor's controls.
Namespace Infragistics.Win
    Public Enum DefaultableBoolean
        [Default]
        [True]
        [False]
    End Enum
    Public Enum UIElementBorderStyle
        [Default]
        None
        Solid
        Dotted
    End Enum
    Public Enum HAlign
        [Default]
        Left
        Center
        Right
    End Enum
    Public Enum VAlign
        [Default]
        Top
        Middle
        Bottom
    End Enum
    Public Enum GradientStyle
        [Default]
        None
        Vertical
        Horizontal
    End Enum
    Public Enum GradientAlignment
        [Default]
        Element
    End Enum
    Public Enum Alpha
        [Default]
        Opaque
        Transparent
    End Enum
    Public Enum TextTrimming
        [Default]
        None
        Word
        EllipsisCharacter
    End Enum
    Public Enum HeaderStyle
        [Default]
        Standard
        WindowsXPCommand
    End Enum
    Public Enum ToolTipImage
        [Default]
        None
        Custom
    End Enum
    Public Enum ScaleImage
        [Default]
        Never
        Always
    End Enum
    Public Enum ToolTipTextStyle
        [Default]
        Raw
        Formatted
    End Enum
    Public Enum ToolTipDisplayStyle
        [Default]
        Standard
        Office
        Office2007
        WindowsVista
    End Enum
    Public Enum DropDownStyle
        [Default]
        DropDown
        DropDownList
    End Enum
    Public Enum TextFlowDirection
        Horizontal
        Vertical
    End Enum
    Public Enum ValueListSortStyle
        None
        Ascending
        Descending
    End Enum
    Public Enum AutoSuggestFilterMode
        [Default]
        StartsWith
        Contains
    End Enum
    Public Enum AutoCompleteMode
        [Default]
        None
        Suggest
        Append
        SuggestAppend
    End Enum

    Public Class FontData
        Public Property Bold As DefaultableBoolean
        Public Property Name As String
        Public Property SizeInPoints As Single
        Public Property BoldAsString As String
            Get
                Return Bold.ToString()
            End Get
            Set(value As String)
                ' Text that names no value (such as a hidden-string stand-in) leaves the setting as it is.
                [Enum].TryParse(value, True, Bold)
            End Set
        End Property
        ''' <summary>The font these settings make of <paramref name="baseFont"/>.</summary>
        Public Function Apply(baseFont As Font) As Font
            Dim style = baseFont.Style
            If Bold <> DefaultableBoolean.Default Then style = If(Bold = DefaultableBoolean.True, style Or FontStyle.Bold, style And Not FontStyle.Bold)
            Return New Font(If(Name, baseFont.FontFamily.Name), If(SizeInPoints > 0, SizeInPoints, baseFont.SizeInPoints), style)
        End Function
    End Class

    Public MustInherit Class AppearanceBase
        Public Property Key As String
        Public Property BackColor As Color = Color.Empty
        Public Property BackColor2 As Color = Color.Empty
        Public Property ForeColor As Color = Color.Empty
        Public Property BorderColor As Color = Color.Empty
        Public Property BackGradientStyle As GradientStyle
        Public Property BackGradientAlignment As GradientAlignment
        Public Property BackColorAlpha As Alpha
        Public Property Image As Object
        Public Property ImageHAlign As HAlign
        Public Property ImageVAlign As VAlign
        Public Property TextHAlign As HAlign
        Public Property TextVAlign As VAlign
        Public Property TextTrimming As TextTrimming
        Public Property FontData As New FontData
        Public Property Cursor As Cursor
        Public Property TextHAlignAsString As String
            Get
                Return TextHAlign.ToString()
            End Get
            Set(value As String)
                ' "Far" is the right-hand side, as in StringAlignment.
                [Enum].TryParse(If(value = "Far", "Right", value), True, TextHAlign)
            End Set
        End Property
        Public Property TextVAlignAsString As String
            Get
                Return TextVAlign.ToString()
            End Get
            Set(value As String)
                [Enum].TryParse(value, True, TextVAlign)
            End Set
        End Property

        ''' <summary>Puts the colours, font and image that are set onto <paramref name="c"/>.</summary>
        Public Sub ApplyTo(c As Control)
            If c Is Nothing Then Return
            If Not BackColor.IsEmpty Then c.BackColor = BackColor
            If Not ForeColor.IsEmpty Then c.ForeColor = ForeColor
            If FontData.Bold <> DefaultableBoolean.Default OrElse FontData.SizeInPoints > 0 OrElse FontData.Name IsNot Nothing Then c.Font = FontData.Apply(c.Font)
            Dim img = TryCast(Image, Image)
            If img IsNot Nothing Then
                If TypeOf c Is Label Then DirectCast(c, Label).Image = img
                If TypeOf c Is ButtonBase Then DirectCast(c, ButtonBase).Image = img
            End If
            If TypeOf c Is Label AndAlso TextHAlign <> HAlign.Default Then DirectCast(c, Label).TextAlign = Align(TextHAlign, TextVAlign)
        End Sub

        Friend Shared Function Align(h As HAlign, v As VAlign) As ContentAlignment
            Dim col = If(h = HAlign.Center, 1, If(h = HAlign.Right, 2, 0))
            Dim row = If(v = VAlign.Middle, 1, If(v = VAlign.Bottom, 2, 0))
            Return CType(1 << (row * 4 + col), ContentAlignment)
        End Function
    End Class

    Public Class Appearance
        Inherits AppearanceBase
        Public Sub New()
        End Sub
        Public Sub New(key As String)
            Me.Key = key
        End Sub
    End Class

    Public Class AppearancesCollection
        Inherits System.Collections.ObjectModel.KeyedCollection(Of String, AppearanceBase)
        Protected Overrides Function GetKeyForItem(item As AppearanceBase) As String
            Return If(item.Key, "")
        End Function
        Public Overloads Function Add(key As String) As Appearance
            Dim a As New Appearance(key)
            Add(a)
            Return a
        End Function
        Public Sub AddRange(items As AppearanceBase())
            For Each a In items
                Add(a)
            Next
        End Sub
        Public Function Exists(key As String) As Boolean
            Return Contains(key)
        End Function
    End Class

    ''' <summary>An appearance with every property resolved.</summary>
    Public Class AppearanceData
        Public Property BackColor As Color
        Public Property ForeColor As Color
        Public Property FontData As New FontData
        Public Property Image As Object
    End Class

    ''' <summary>Items found by their key; keys compare without regard to case.</summary>
    Public MustInherit Class KeyedItems(Of T)
        Inherits System.Collections.ObjectModel.Collection(Of T)
        Private ReadOnly _key As Func(Of T, String)
        Protected Sub New(key As Func(Of T, String))
            _key = key
        End Sub
        Default Public Overloads ReadOnly Property Item(key As String) As T
            Get
                Return Me.First(Function(i) String.Equals(_key(i), key, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property
        Public Function Exists(key As String) As Boolean
            Return Me.Any(Function(i) String.Equals(_key(i), key, StringComparison.OrdinalIgnoreCase))
        End Function
        Public Overloads Sub Remove(key As String)
            If Exists(key) Then MyBase.Remove(Me(key))
        End Sub
        Public Sub AddRange(items As IEnumerable)
            For Each i As T In items
                Add(i)
            Next
        End Sub
    End Class

    ''' <summary>An enumerator handed out under the vendor's enumerator type names.</summary>
    Public Class ItemEnumerator(Of T)
        Implements IEnumerator(Of T)
        Private ReadOnly _e As IEnumerator(Of T)
        Friend Sub New(e As IEnumerator(Of T))
            _e = e
        End Sub
        Public ReadOnly Property Current As T Implements IEnumerator(Of T).Current
            Get
                Return _e.Current
            End Get
        End Property
        Private ReadOnly Property Current1 As Object Implements IEnumerator.Current
            Get
                Return _e.Current
            End Get
        End Property
        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            Return _e.MoveNext()
        End Function
        Public Sub Reset() Implements IEnumerator.Reset
            _e.Reset()
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            _e.Dispose()
        End Sub
    End Class

    Public Class ValueListItem
        Public Sub New()
        End Sub
        Public Sub New(dataValue As Object, Optional displayText As String = Nothing)
            Me.DataValue = dataValue
            Me.DisplayText = displayText
        End Sub
        Public Property DataValue As Object
        Public Property DisplayText As String
        Public Property Tag As Object
        Public Property Appearance As New Appearance
        Public Overrides Function ToString() As String
            Return If(DisplayText, Convert.ToString(DataValue))
        End Function
    End Class

    Public Class ValueListItemsCollection
        Inherits System.Collections.ObjectModel.Collection(Of ValueListItem)
        Friend Changed As Action
        Private _list As ValueList
        Public ReadOnly Property ValueList As ValueList
            Get
                If _list Is Nothing Then _list = New ValueList(Me)
                Return _list
            End Get
        End Property
        Protected Overrides Sub InsertItem(index As Integer, item As ValueListItem)
            MyBase.InsertItem(index, item)
            Changed?.Invoke()
        End Sub
        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            Changed?.Invoke()
        End Sub
        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            Changed?.Invoke()
        End Sub
        Public Overloads Function Add(dataValue As Object, Optional displayText As String = Nothing) As ValueListItem
            Dim i As New ValueListItem(dataValue, displayText)
            Add(i)
            Return i
        End Function
        Public Sub AddRange(items As IEnumerable(Of ValueListItem))
            For Each i In items
                Add(i)
            Next
        End Sub
    End Class

    Public Class ValueList
        Public Sub New()
        End Sub
        Public Sub New(key As String)
            Me.Key = key
        End Sub
        Friend Sub New(items As ValueListItemsCollection)
            ValueListItems = items
        End Sub
        Public Property Key As String
        ''' <summary>
        ''' Only stored here, so the items keep the order in which they were added; the vendor's
        ''' value list sorts its items by this style.
        ''' </summary>
        Public Property SortStyle As ValueListSortStyle
        Public ReadOnly Property ValueListItems As ValueListItemsCollection = New ValueListItemsCollection
        Public Function FindByDataValue(dataValue As Object) As ValueListItem
            Return ValueListItems.FirstOrDefault(Function(i) Equals(i.DataValue, dataValue))
        End Function
    End Class

    ''' <summary>Check box glyph images; the check boxes keep the standard glyphs.</summary>
    Public Class CheckBoxImageGlyphInfo
        Public Sub New(image As Bitmap, description As String)
            Me.Image = image
            Me.Description = description
        End Sub
        Public ReadOnly Property Image As Bitmap
        Public ReadOnly Property Description As String
    End Class

    Public Class TextOrientationInfo
        Public Sub New(degrees As Integer, flowDirection As TextFlowDirection)
            Me.Degrees = degrees
            Me.FlowDirection = flowDirection
        End Sub
        Public ReadOnly Property Degrees As Integer
        Public ReadOnly Property FlowDirection As TextFlowDirection
    End Class

    ''' <summary>A rectangle of a control, as the vendor's UI element tree gives it.</summary>
    Public Class UIElement
        Private ReadOnly _context As Object
        Public Sub New(control As Control, rect As Rectangle, Optional context As Object = Nothing)
            Me.Control = control
            Me.Rect = rect
            _context = context
        End Sub
        Public ReadOnly Property ChildElements As New List(Of UIElement)
        Friend Hit As Func(Of Point, Object)
        ''' <summary>The element at <paramref name="p"/>, showing the object found there.</summary>
        Public Function ElementFromPoint(p As Point) As UIElement
            Return New UIElement(Control, Rect, Hit?.Invoke(p))
        End Function
        ''' <summary>The first element under this one that is of <paramref name="type"/>.</summary>
        Public Function GetDescendant(type As Type) As UIElement
            For Each c In ChildElements
                Dim d = If(type.IsInstanceOfType(c), c, c.GetDescendant(type))
                If d IsNot Nothing Then Return d
            Next
            Return Nothing
        End Function
        ''' <summary>The object the element shows, where it is of <paramref name="type"/>.</summary>
        Public Function GetContext(type As Type, Optional resolve As Boolean = False) As Object
            ' The resolve argument is ignored and only this element's own context is checked. The
            ' vendor's element, with resolve set, also looks for the context on its parent
            ' elements.
            Return If(type.IsInstanceOfType(_context), _context, Nothing)
        End Function
        Public ReadOnly Property Control As Control
        Public ReadOnly Property Rect As Rectangle
    End Class
End Namespace

Namespace Infragistics.Shared
    Public MustInherit Class KeyedSubObjectBase
        Public Property Key As String
        Public Property Tag As Object
    End Class
End Namespace

Namespace Infragistics.Win.AppStyling
    ''' <summary>Application style libraries (look only): loading one checks that the file can be read.</summary>
    Public NotInheritable Class StyleManager
        ''' <summary>
        ''' The file is only opened and closed, so an unreadable path still throws but no style is
        ''' loaded or applied. The update and styleSetName arguments are ignored, whereas the
        ''' vendor's manager applies the loaded library to the controls.
        ''' </summary>
        Public Shared Sub Load(fileName As String, Optional update As Boolean = True, Optional styleSetName As String = Nothing)
            Using IO.File.OpenRead(fileName)
            End Using
        End Sub
    End Class
End Namespace

Namespace Infragistics.Win.AppStyling.Runtime
    ''' <summary>The vendor's runtime style editor (a plain stand-in: a titled dialog with no style settings).</summary>
    Public Class AppStylistRuntime
        Public Function ShowRuntimeApplicationStyleEditor(owner As System.Windows.Forms.IWin32Window, title As String) As System.Windows.Forms.DialogResult
            Using editor As New System.Windows.Forms.Form With {.Text = title}
                Return editor.ShowDialog(owner)
            End Using
        End Function
    End Class
End Namespace

Namespace Infragistics.Shared
    ''' <summary>Replacement texts for the vendor's own built-in strings, by resource name.</summary>
    Public Class ResourceCustomizer
        Private ReadOnly _strings As New Dictionary(Of String, String)
        ''' <summary>
        ''' Strings are kept here but nothing reads them back, so the built-in texts stay as they
        ''' are; in the vendor's library a customized string replaces the built-in one of that name.
        ''' </summary>
        Public Sub SetCustomizedString(name As String, value As String)
            _strings(name) = value
        End Sub
    End Class
End Namespace

Namespace Infragistics.Win
    Public NotInheritable Class Resources
        Public Shared ReadOnly Property Customizer As New Infragistics.Shared.ResourceCustomizer
    End Class
End Namespace

Namespace Infragistics.Win.UltraWinGrid
    Public NotInheritable Class Resources
        Public Shared ReadOnly Property Customizer As New Infragistics.Shared.ResourceCustomizer
    End Class
End Namespace

Namespace Infragistics.Win.SupportDialogs
    Public NotInheritable Class Resources
        Public Shared ReadOnly Property Customizer As New Infragistics.Shared.ResourceCustomizer
    End Class
End Namespace
