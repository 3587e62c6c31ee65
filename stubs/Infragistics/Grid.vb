' Stand-in for the control vendor's grid (Infragistics.Win.UltraWinGrid) on DataGridView, bound to
' the grid's data source; the layout's band columns set the DataGridView columns (caption, hidden,
' format, read-only, position, width). UltraCombo is a ComboBox over the same rows.
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinGrid
    Public Enum Activation
        AllowEdit
        ActivateOnly
        NoEdit
        Disabled
    End Enum
    Public Enum CellClickAction
        [Default]
        Edit
        RowSelect
        CellSelect
        EditAndSelectText
    End Enum
    Public Enum SelectType
        [Default]
        None
        [Single]
        Extended
        SingleAutoDrag
        ExtendedAutoDrag
    End Enum
    Public Enum AllowAddNew
        [Default]
        No
        Yes
    End Enum
    Public Enum AllowColMoving
        [Default]
        NotAllowed
        WithinBand
    End Enum
    Public Enum AllowColSwapping
        [Default]
        NotAllowed
        WithinBand
    End Enum
    Public Enum AllowColSizing
        [Default]
        None
        Free
        Synchronized
    End Enum
    Public Enum ScrollStyle
        [Default]
        Immediate
        Deferred
    End Enum
    Public Enum ScrollBounds
        ScrollToLastItem
        ScrollToFill
    End Enum
    Public Enum AutoFitStyle
        None
        ResizeAllColumns
        ExtendLastColumn
    End Enum
    Public Enum RowSizing
        [Default]
        Fixed
        Free
        AutoFixed
        AutoFree
    End Enum
    Public Enum Nullable
        Automatic
        Null
        EmptyString
        [Nothing]
    End Enum
    Public Enum LabelPosition
        [Default]
        None
        Left
        Top
    End Enum
    Public Enum ViewStyleBand
        [Default]
        Horizontal
        Vertical
        OutlookGroupBy
    End Enum
    Public Enum ViewStyle
        [Default]
        SingleBand
        MultiBand
    End Enum
    Public Enum SortIndicator
        [Default]
        None
        Ascending
        Descending
        Disabled
    End Enum
    Public Enum HeaderClickAction
        [Default]
        [Select]
        SortSingle
        SortMulti
    End Enum
    Public Enum SummaryType
        Sum
        Average
        Minimum
        Maximum
        Count
    End Enum
    Public Enum SummaryPosition
        Left
        Center
        Right
        UseSummaryPositionColumn
    End Enum
    Public Enum SummaryDisplayAreas
        [Default]
        None
        Bottom
        BottomFixed
    End Enum
    Public Enum FilterUIType
        [Default]
        HeaderIcons
        FilterRow
    End Enum
    Public Enum RowLayoutStyle
        None
        ColumnLayout
        GroupLayout
    End Enum
    Public Enum PerformAutoSizeType
        None
        VisibleRows
        AllRowsInBand
    End Enum
    Public Enum UltraComboStyle
        [Default]
        DropDown
        DropDownList
    End Enum
    Public Enum AllowRowSummaries
        [Default]
        [False]
        [True]
    End Enum

    Public Class ColumnHeader
        Public Property Caption As String
        Public Property VisiblePosition As Integer = -1
        Public Property Appearance As New Appearance
        Public Property ToolTipText As String
        Public Property SortIndicator As SortIndicator
        Public Property Editor As Object
    End Class

    Public Class RowLayoutColumnInfo
        Public Property OriginX As Integer
        Public Property OriginY As Integer
        Public Property SpanX As Integer
        Public Property SpanY As Integer
        Public Property PreferredCellSize As Size
        Public Property PreferredLabelSize As Size
        Public Property LabelPosition As LabelPosition
        Public Property ParentGroup As Object
    End Class

    Public Class UltraGridColumn
        Friend Grid As UltraGrid
        Private _hidden As Boolean, _width As Integer
        Public Sub New(key As String, Optional visiblePosition As Integer = -1, Optional valueList As Object = Nothing, Optional group As Integer = 0, Optional sortIndicator As SortIndicator = SortIndicator.Default, Optional hidden As Boolean = False)
            Me.Key = key
            Header.VisiblePosition = visiblePosition
            Header.SortIndicator = sortIndicator
            _hidden = hidden
        End Sub
        Public Property Key As String
        Public Property Tag As Object
        Public ReadOnly Property Header As New ColumnHeader
        Public Property CellActivation As Activation
        Public Property CellClickAction As CellClickAction
        Public Property CellAppearance As New Appearance
        Public Property Format As String
        Public Property Nullable As Nullable
        Public Property NullText As String
        Public Property DataType As Type
        Public Property ValueList As Object
        Public Property RowLayoutColumnInfo As New RowLayoutColumnInfo
        Public Property AllowRowSummaries As AllowRowSummaries
        Public Property MinWidth As Integer
        Public Property Hidden As Boolean
            Get
                Return _hidden
            End Get
            Set(v As Boolean)
                _hidden = v
                Grid?.ApplyColumns()
            End Set
        End Property
        Public Property Width As Integer
            Get
                Dim c = Grid?.GridColumn(Me)
                Return If(c Is Nothing, _width, c.Width)
            End Get
            Set(v As Integer)
                ' ApplyColumns never copies this stored width to the DataGridView column, so
                ' setting Width resizes no shown column, and once bound the getter reports the
                ' shown width instead; in Infragistics setting Width resizes the column.
                _width = v
                Grid?.ApplyColumns()
            End Set
        End Property
        ''' <summary>
        ''' type and includeHeader are ignored: the DataGridView sizes the column to all its cells
        ''' and its header, whereas Infragistics honours both arguments.
        ''' </summary>
        Public Sub PerformAutoResize(Optional type As PerformAutoSizeType = PerformAutoSizeType.VisibleRows, Optional includeHeader As Boolean = True)
            Dim gc = Grid?.GridColumn(Me)
            If gc IsNot Nothing Then Grid.AutoResizeColumn(gc.Index)
        End Sub
        Public Property ForceApplyResources As String
    End Class

    Public Class ColumnsCollection
        Inherits KeyedItems(Of UltraGridColumn)
        Public Sub New()
            MyBase.New(Function(x) x.Key)
        End Sub
    End Class

    Public Class SummarySettings
        ''' <summary>
        ''' Only key, type and position are kept, and no summary is ever computed or shown, whereas
        ''' Infragistics displays summary values in the grid.
        ''' </summary>
        Public Sub New(key As String, type As SummaryType, valueList As Object, sourceColumn As String, sourceIndex As Integer, sourceBand As Boolean, bandKey As String, bandIndex As Integer, position As SummaryPosition, positionColumn As String, positionIndex As Integer, positionBand As Boolean)
            Me.Key = key
            SummaryType = type
            SummaryPosition = position
        End Sub
        Public Property Key As String
        Public Property SummaryType As SummaryType
        Public Property SummaryPosition As SummaryPosition
        Public Property DisplayFormat As String
        Public Property Appearance As New Appearance
        Public Property GroupBySummaryValueAppearance As New Appearance
    End Class

    ''' <summary>
    ''' Of these settings only AllowUpdate and SelectTypeRow (read by ApplyColumns) and the two row
    ''' spacings are used; the rest, appearances included, are stored without effect, whereas in
    ''' Infragistics they style and govern the grid.
    ''' </summary>
    Public Class UltraGridOverride
        Public Property ActiveCellAppearance As New Appearance
        Public Property ActiveRowAppearance As New Appearance
        Public Property CardAreaAppearance As New Appearance
        Public Property CellAppearance As New Appearance
        Public Property GroupByRowAppearance As New Appearance
        Public Property HeaderAppearance As New Appearance
        Public Property RowAppearance As New Appearance
        Public Property TemplateAddRowAppearance As New Appearance
        Public Property AllowRowFiltering As DefaultableBoolean
        Public Property AllowUpdate As DefaultableBoolean
        Public Property AllowDelete As DefaultableBoolean
        Public Property AllowAddNew As AllowAddNew
        Public Property AllowColMoving As AllowColMoving
        Public Property AllowColSwapping As AllowColSwapping
        Public Property AllowColSizing As AllowColSizing
        Public Property AllowRowSummaries As AllowRowSummaries
        Public Property BorderStyleCell As UIElementBorderStyle
        Public Property BorderStyleRow As UIElementBorderStyle
        Public Property CellClickAction As CellClickAction
        Public Property CellPadding As Integer
        Public Property FilterUIType As FilterUIType
        Public Property HeaderClickAction As HeaderClickAction
        Public Property HeaderStyle As HeaderStyle
        Public Property RowSelectors As DefaultableBoolean
        Public Property RowSizing As RowSizing
        Public Property SelectTypeRow As SelectType
        Public Property SelectTypeCell As SelectType
        Public Property SelectTypeCol As SelectType
        Public Property SummaryDisplayArea As SummaryDisplayAreas
        Public Property RowSpacingBefore As Integer
        Public Property RowSpacingAfter As Integer
    End Class

    Public Class UltraGridBand
        Friend Grid As UltraGrid
        Public Sub New(key As String, parentIndex As Integer)
            Me.Key = key
        End Sub
        Public Property Key As String
        Public ReadOnly Property Columns As New ColumnsCollection
        Public ReadOnly Property Summaries As New List(Of SummarySettings)
        Public Property Override As New UltraGridOverride
        Public ReadOnly Property Header As New ColumnHeader
        Public Property ColHeadersVisible As Boolean = True
        Public Property Hidden As Boolean
        Public Property RowLayoutStyle As RowLayoutStyle
        Public ReadOnly Property Index As Integer
            Get
                Return If(Grid Is Nothing, 0, Grid.DisplayLayout.Bands.IndexOf(Me))
            End Get
        End Property
    End Class

    Public Class BandsCollection
        Inherits System.Collections.ObjectModel.Collection(Of UltraGridBand)
        ''' <summary>The band of that key; the grid shows one band, so an unknown key gives it.</summary>
        Default Public Overloads ReadOnly Property Item(key As String) As UltraGridBand
            Get
                Return If(Me.FirstOrDefault(Function(b) b.Key = key), Me(0))
            End Get
        End Property
    End Class

    Public Class GroupByBox
        Public Property Appearance As New Appearance
        Public Property BandLabelAppearance As New Appearance
        Public Property PromptAppearance As New Appearance
        Public Property BorderStyle As UIElementBorderStyle
        Public Property Hidden As Boolean
    End Class

    Public Class EmptyRowSettings
        Public Property ShowEmptyRows As Boolean
    End Class

    Public Class UltraGridLayout
        Friend Grid As UltraGrid
        Public ReadOnly Property Bands As New BandsCollection
        Public ReadOnly Property Override As New UltraGridOverride
        Public ReadOnly Property GroupByBox As New GroupByBox
        Public ReadOnly Property EmptyRowSettings As New EmptyRowSettings
        Public Property Appearance As New Appearance
        Public Property BorderStyle As UIElementBorderStyle
        Public Property CaptionVisible As DefaultableBoolean
        Public Property MaxColScrollRegions As Integer
        Public Property MaxRowScrollRegions As Integer
        Public Property ScrollBounds As ScrollBounds
        Public Property ScrollStyle As ScrollStyle
        Public Property ViewStyleBand As ViewStyleBand
        Public Property ViewStyle As ViewStyle
        Public Property AutoFitStyle As AutoFitStyle
        ''' <summary>Band settings as the designer writes them.</summary>
        Public ReadOnly Property BandsSerializer As BandsCollection
            Get
                Return Bands
            End Get
        End Property
        Public ReadOnly Property UIElement As UIElement
            Get
                Return New UIElement(Grid, Grid.ClientRectangle) With {.Hit = Function(p)
                                                                                   Dim i = Grid.HitTest(p.X, p.Y).RowIndex
                                                                                   Return If(i < 0, Nothing, New UltraGridRow(Grid, Grid.BaseRows(i)))
                                                                               End Function}
            End Get
        End Property
    End Class

    Public Class UltraGridCell
        Friend ReadOnly Row As UltraGridRow
        Private ReadOnly _key As String
        Friend Sub New(row As UltraGridRow, key As String)
            Me.Row = row
            _key = key
        End Sub
        Public ReadOnly Property Column As UltraGridColumn
            Get
                ' Always looks in band 0, as Band does for rows: the stub shows a single band and
                ' has no child rows, unlike Infragistics' multi-band layouts.
                Return Row.Grid.DisplayLayout.Bands(0).Columns(_key)
            End Get
        End Property
        Public Property Value As Object
            Get
                Return Row.GridRow.Cells(_key).Value
            End Get
            Set(v As Object)
                Row.GridRow.Cells(_key).Value = v
            End Set
        End Property
        Public ReadOnly Property Text As String
            Get
                Return Convert.ToString(Row.GridRow.Cells(_key).FormattedValue)
            End Get
        End Property
        ''' <summary>
        ''' Per-cell Appearance and Activation are stored only; editing follows the column's
        ''' read-only state set by ApplyColumns, unlike Infragistics, where a cell's Activation
        ''' overrides its column's.
        ''' </summary>
        Public Property Appearance As New Appearance
        Public Property Activation As Activation
    End Class

    Public Class UltraGridRow
        Friend ReadOnly Grid As UltraGrid
        Friend ReadOnly GridRow As DataGridViewRow
        Friend Sub New(grid As UltraGrid, row As DataGridViewRow)
            Me.Grid = grid
            GridRow = row
        End Sub
        Public ReadOnly Property Index As Integer
            Get
                Return GridRow.Index
            End Get
        End Property
        Public ReadOnly Property ListObject As Object
            Get
                Return GridRow.DataBoundItem
            End Get
        End Property
        Public ReadOnly Property Cells(key As String) As UltraGridCell
            Get
                Return New UltraGridCell(Me, key)
            End Get
        End Property
        Public ReadOnly Property Cells(index As Integer) As UltraGridCell
            Get
                Return New UltraGridCell(Me, Grid.Columns(index).Name)
            End Get
        End Property
        Public Property Tag As Object
            Get
                Return GridRow.Tag
            End Get
            Set(v As Object)
                GridRow.Tag = v
            End Set
        End Property
        Public Property Selected As Boolean
            Get
                Return GridRow.Selected
            End Get
            Set(v As Boolean)
                GridRow.Selected = v
            End Set
        End Property
        Public Property Hidden As Boolean
            Get
                Return Not GridRow.Visible
            End Get
            Set(v As Boolean)
                GridRow.Visible = Not v
            End Set
        End Property
        Public Property Appearance As New Appearance
        Public Property ToolTipText As String
        Public ReadOnly Property Height As Integer
            Get
                Return GridRow.Height
            End Get
        End Property
        ''' <summary>
        ''' Reads only the layout override, so a band's row spacing is never used, whereas
        ''' Infragistics resolves the band's setting first.
        ''' </summary>
        Public ReadOnly Property RowSpacingBeforeResolved As Integer
            Get
                Return Grid.DisplayLayout.Override.RowSpacingBefore
            End Get
        End Property
        Public ReadOnly Property RowSpacingAfterResolved As Integer
            Get
                Return Grid.DisplayLayout.Override.RowSpacingAfter
            End Get
        End Property
        Public ReadOnly Property Band As UltraGridBand
            Get
                Return Grid.DisplayLayout.Bands(0)
            End Get
        End Property
        Public Sub Activate()
            Grid.ActiveRow = Me
        End Sub
        ''' <summary>
        ''' A new UltraGridRow is made on every access, so rows compare by the DataGridView row they
        ''' wrap; Is on two wrappers of one row is False, unlike Infragistics.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is UltraGridRow AndAlso DirectCast(obj, UltraGridRow).GridRow Is GridRow
        End Function
        Public Overrides Function GetHashCode() As Integer
            Return GridRow.GetHashCode()
        End Function
    End Class

    Public Class RowsCollection
        Implements IEnumerable(Of UltraGridRow)
        Private ReadOnly _grid As UltraGrid
        Friend Sub New(grid As UltraGrid)
            _grid = grid
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _grid.BaseRows.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As UltraGridRow
            Get
                Return New UltraGridRow(_grid, _grid.BaseRows(index))
            End Get
        End Property
        ''' <summary>Moves the row's item to <paramref name="index"/> in the bound list, where the list allows it.</summary>
        Public Sub Move(row As UltraGridRow, index As Integer)
            Dim list = TryCast(ListBindingHelper.GetList(_grid.DataSource, _grid.DataMember), IList)
            If list Is Nothing OrElse list.IsFixedSize OrElse list.IsReadOnly Then Return
            Dim item = row.ListObject
            list.Remove(item)
            list.Insert(Math.Min(index, list.Count), item)
        End Sub
        Public Function GetEnumerator() As RowEnumerator
            Return New RowEnumerator(_grid.BaseRows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).Select(Function(r) New UltraGridRow(_grid, r)).GetEnumerator())
        End Function
        Private Function GetEnumerator1() As IEnumerator(Of UltraGridRow) Implements IEnumerable(Of UltraGridRow).GetEnumerator
            Return GetEnumerator()
        End Function
        Private Function GetEnumerator2() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Enum RowScrollAction
        LineUp
        LineDown
        PageUp
        PageDown
        Top
        Bottom
    End Enum

    Public Class RowScrollRegion
        Private ReadOnly _grid As UltraGrid
        Friend Sub New(grid As UltraGrid)
            _grid = grid
        End Sub
        Public Sub Scroll(action As RowScrollAction)
            If _grid.BaseRows.Count = 0 Then Return
            Dim first = Math.Max(0, _grid.FirstDisplayedScrollingRowIndex), page = Math.Max(1, _grid.DisplayedRowCount(False))
            Select Case action
                Case RowScrollAction.LineUp : first -= 1
                Case RowScrollAction.LineDown : first += 1
                Case RowScrollAction.PageUp : first -= page
                Case RowScrollAction.PageDown : first += page
                Case RowScrollAction.Top : first = 0
                Case RowScrollAction.Bottom : first = _grid.BaseRows.Count - 1
            End Select
            _grid.FirstDisplayedScrollingRowIndex = Math.Min(_grid.BaseRows.Count - 1, Math.Max(0, first))
        End Sub
    End Class

    Public Class RowEnumerator
        Inherits ItemEnumerator(Of UltraGridRow)
        Friend Sub New(e As IEnumerator(Of UltraGridRow))
            MyBase.New(e)
        End Sub
    End Class

    Public Class SelectedRowsCollection
        Inherits System.Collections.ObjectModel.ReadOnlyCollection(Of UltraGridRow)
        Friend Sub New(rows As IList(Of UltraGridRow))
            MyBase.New(rows)
        End Sub
    End Class

    Public Class Selected
        Private ReadOnly _grid As UltraGrid
        Friend Sub New(grid As UltraGrid)
            _grid = grid
        End Sub
        ''' <summary>The selected rows, in the grid's order.</summary>
        Public ReadOnly Property Rows As SelectedRowsCollection
            Get
                Return New SelectedRowsCollection(_grid.SelectedRows.Cast(Of DataGridViewRow).OrderBy(Function(r) r.Index).Select(Function(r) New UltraGridRow(_grid, r)).ToList())
            End Get
        End Property
    End Class

    Public Class InitializeLayoutEventArgs
        Inherits EventArgs
        Public Sub New(layout As UltraGridLayout)
            Me.Layout = layout
        End Sub
        Public ReadOnly Property Layout As UltraGridLayout
    End Class
    Public Class InitializeRowEventArgs
        Inherits EventArgs
        Public Sub New(row As UltraGridRow)
            Me.Row = row
        End Sub
        Public ReadOnly Property Row As UltraGridRow
    End Class
    Public Class AfterSelectChangeEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' Always UltraGridRow here, and the event follows every DataGridView selection change,
        ''' cell moves included; Infragistics reports the kind of object whose selection changed.
        ''' </summary>
        Public ReadOnly Property Type As Type = GetType(UltraGridRow)
    End Class
    Public Delegate Sub InitializeLayoutEventHandler(sender As Object, e As InitializeLayoutEventArgs)
    Public Delegate Sub InitializeRowEventHandler(sender As Object, e As InitializeRowEventArgs)
    Public Delegate Sub AfterSelectChangeEventHandler(sender As Object, e As AfterSelectChangeEventArgs)

    Public Class UltraGrid
        Inherits DataGridView
        Public Sub New()
            DisplayLayout = New UltraGridLayout With {.Grid = Me}
            Rows = New RowsCollection(Me)
            Selected = New Selected(Me)
            SelectionMode = DataGridViewSelectionMode.FullRowSelect
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
            RowHeadersVisible = False
            BackgroundColor = SystemColors.Window
        End Sub
        Public ReadOnly Property DisplayLayout As UltraGridLayout
        Public Shadows ReadOnly Property Rows As RowsCollection
        Friend ReadOnly Property BaseRows As DataGridViewRowCollection
            Get
                Return MyBase.Rows
            End Get
        End Property
        Public ReadOnly Property Selected As Selected
        Public ReadOnly Property ActiveRowScrollRegion As RowScrollRegion
            Get
                Return New RowScrollRegion(Me)
            End Get
        End Property
        Public Property UseAppStyling As Boolean = True
        Public Property StyleSetName As String
        ''' <summary>
        ''' Stored only; no caption is drawn, whereas Infragistics shows Text as the grid's caption.
        ''' </summary>
        Public Property Text As String
        Public Event InitializeLayout As InitializeLayoutEventHandler
        Public Event InitializeRow As InitializeRowEventHandler
        Public Event AfterSelectChange As AfterSelectChangeEventHandler
        Public Event SelectionDrag As CancelEventHandler

        Public Property ActiveRow As UltraGridRow
            Get
                Return If(CurrentRow Is Nothing, Nothing, New UltraGridRow(Me, CurrentRow))
            End Get
            Set(v As UltraGridRow)
                If v Is Nothing Then CurrentCell = Nothing : Return
                Dim c = Columns.Cast(Of DataGridViewColumn).FirstOrDefault(Function(x) x.Visible)
                If c IsNot Nothing Then CurrentCell = v.GridRow.Cells(c.Index)
            End Set
        End Property

        ''' <summary>Commits the edit in progress to the data source.</summary>
        Public Sub UpdateData()
            EndEdit()
            BindingContext(DataSource, DataMember)?.EndCurrentEdit()
        End Sub
        Public Sub SetDataBinding(dataSource As Object, dataMember As String)
            Me.DataMember = If(dataMember, "")
            Me.DataSource = dataSource
        End Sub

        Friend Function GridColumn(c As UltraGridColumn) As DataGridViewColumn
            Return If(Columns.Contains(c.Key), Columns(c.Key), Nothing)
        End Function

        ''' <summary>Applies the band's column settings to the DataGridView columns, and adds a band
        ''' column for each bound column the band does not name.</summary>
        Friend Sub ApplyColumns()
            If DisplayLayout.Bands.Count = 0 Then DisplayLayout.Bands.Add(New UltraGridBand(If(String.IsNullOrEmpty(DataMember), "0", DataMember), -1))
            Dim band = DisplayLayout.Bands(0)
            band.Grid = Me
            For Each gc As DataGridViewColumn In Columns
                If Not band.Columns.Exists(gc.Name) Then band.Columns.Add(New UltraGridColumn(gc.Name))
            Next
            Dim positioned As New List(Of Tuple(Of Integer, DataGridViewColumn))
            For Each c In band.Columns
                c.Grid = Me
                Dim gc = GridColumn(c)
                If gc Is Nothing Then Continue For
                gc.Visible = Not c.Hidden
                If c.Header.Caption IsNot Nothing Then gc.HeaderText = c.Header.Caption
                If c.Format IsNot Nothing Then gc.DefaultCellStyle.Format = c.Format
                If c.NullText IsNot Nothing Then gc.DefaultCellStyle.NullValue = c.NullText
                gc.ReadOnly = c.CellActivation <> Activation.AllowEdit OrElse band.Override.AllowUpdate = DefaultableBoolean.False OrElse DisplayLayout.Override.AllowUpdate = DefaultableBoolean.False
                If c.Header.VisiblePosition >= 0 Then positioned.Add(Tuple.Create(c.Header.VisiblePosition, gc))
            Next
            For Each p In positioned.OrderBy(Function(x) x.Item1)
                p.Item2.DisplayIndex = Math.Min(p.Item1, Columns.Count - 1)
            Next
            If DisplayLayout.AutoFitStyle = AutoFitStyle.ResizeAllColumns Then AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            ' Mono's Columns.GetLastColumn gives Nothing, so the last visible column is looked up here.
            Dim lastVisible = Columns.Cast(Of DataGridViewColumn).Where(Function(x) x.Visible).OrderBy(Function(x) x.DisplayIndex).LastOrDefault()
            If DisplayLayout.AutoFitStyle = AutoFitStyle.ExtendLastColumn AndAlso lastVisible IsNot Nothing Then lastVisible.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            Dim sel = If(band.Override.SelectTypeRow <> SelectType.Default, band.Override.SelectTypeRow, DisplayLayout.Override.SelectTypeRow)
            MultiSelect = Not (sel = SelectType.Single OrElse sel = SelectType.SingleAutoDrag OrElse sel = SelectType.None)
            ColumnHeadersVisible = band.ColHeadersVisible
        End Sub

        Protected Overrides Sub OnDataBindingComplete(e As DataGridViewBindingCompleteEventArgs)
            MyBase.OnDataBindingComplete(e)
            If e.ListChangedType = ListChangedType.Reset Then
                ApplyColumns()
                RaiseEvent InitializeLayout(Me, New InitializeLayoutEventArgs(DisplayLayout))
                ApplyColumns()
                For Each r In Rows
                    RaiseEvent InitializeRow(Me, New InitializeRowEventArgs(r))
                Next
            End If
        End Sub

        ''' <summary>
        ''' InitializeRow is raised after a reset binding and for single added rows, but not when a
        ''' row's values change, where Infragistics raises it again.
        ''' </summary>
        Protected Overrides Sub OnRowsAdded(e As DataGridViewRowsAddedEventArgs)
            MyBase.OnRowsAdded(e)
            If e.RowCount = 1 AndAlso Not MyBase.Rows(e.RowIndex).IsNewRow Then RaiseEvent InitializeRow(Me, New InitializeRowEventArgs(New UltraGridRow(Me, MyBase.Rows(e.RowIndex))))
        End Sub

        Protected Overrides Sub OnSelectionChanged(e As EventArgs)
            MyBase.OnSelectionChanged(e)
            RaiseEvent AfterSelectChange(Me, New AfterSelectChangeEventArgs())
        End Sub

        ''' <summary>Dragging with the left button over selected rows starts a selection drag.</summary>
        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            ' Raised on every such mouse move, over any row, selected or not, and a handler's
            ' Cancel is never read, whereas Infragistics raises it once as a drag of selected rows
            ' begins.
            If e.Button = MouseButtons.Left AndAlso SelectedRows.Count > 0 AndAlso HitTest(e.X, e.Y).RowIndex >= 0 Then
                RaiseEvent SelectionDrag(Me, New CancelEventArgs())
            End If
        End Sub
    End Class

    Public Class RowSelectedEventArgs
        Inherits EventArgs
        Public Sub New(row As UltraGridRow)
            Me.Row = row
        End Sub
        Public ReadOnly Property Row As UltraGridRow
    End Class
    Public Delegate Sub RowSelectedEventHandler(sender As Object, e As RowSelectedEventArgs)

    ''' <summary>A text box whose drop-down is a grid over the data source; picking a row selects it.</summary>
    Public Class UltraCombo
        Inherits UserControl
        Implements ISupportInitialize
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
        Friend ReadOnly Grid As New UltraGrid With {.BindingContext = New BindingContext(), .MultiSelect = False}
        Private ReadOnly _text As New TextBox With {.ReadOnly = True, .Dock = DockStyle.Fill}
        Private ReadOnly _drop As New ToolStripDropDown
        Private _selected As UltraGridRow
        Public Sub New()
            Dim host As New ToolStripControlHost(Grid) With {.AutoSize = False}
            _drop.Items.Add(host)
            Dim button As New Button With {.Dock = DockStyle.Right, .Width = 20, .Text = "v"}
            AddHandler button.Click, Sub()
                                         host.Size = New Size(Math.Max(Width, PreferredDropDownSize.Width), If(PreferredDropDownSize.Height > 0, PreferredDropDownSize.Height, (MaxDropDownItems + 1) * Grid.RowTemplate.Height + 4))
                                         _drop.Show(Me, 0, Height)
                                     End Sub
            AddHandler Grid.CellClick, Sub(o, e)
                                           If e.RowIndex < 0 Then Return
                                           SelectedRow = Grid.Rows(e.RowIndex)
                                           _drop.Close()
                                       End Sub
            Controls.Add(_text)
            Controls.Add(button)
            Height = _text.PreferredHeight
        End Sub
        Public Property DataSource As Object
            Get
                Return Grid.DataSource
            End Get
            Set(v As Object)
                Grid.DataSource = v
            End Set
        End Property
        ''' <summary>
        ''' These three settings are ignored: the text box is always read-only, so nothing can be
        ''' typed, whereas Infragistics' DropDown style lets the user type.
        ''' </summary>
        Public Property DropDownStyle As UltraComboStyle
        Public Property AutoCompleteMode As AutoCompleteMode
        Public Property AutoSuggestFilterMode As AutoSuggestFilterMode
        Public Property MaxDropDownItems As Integer = 8
        Public Property PreferredDropDownSize As Size
        Public Property Appearance As New Appearance
        Public Property UseAppStyling As Boolean = True
        Public Property StyleSetName As String
        Public ReadOnly Property DisplayLayout As UltraGridLayout
            Get
                Return Grid.DisplayLayout
            End Get
        End Property
        Public ReadOnly Property Rows As RowsCollection
            Get
                Return Grid.Rows
            End Get
        End Property
        Public Property ActiveRow As UltraGridRow
            Get
                Return Grid.ActiveRow
            End Get
            Set(v As UltraGridRow)
                Grid.ActiveRow = v
            End Set
        End Property
        Public Event ValueChanged As EventHandler
        Public Event RowSelected As RowSelectedEventHandler
        ''' <summary>The picked row; the box shows its first column.</summary>
        Public Property SelectedRow As UltraGridRow
            Get
                Return _selected
            End Get
            Set(v As UltraGridRow)
                _selected = v
                If v IsNot Nothing Then Grid.ActiveRow = v
                Dim key = Grid.Columns.Cast(Of DataGridViewColumn).FirstOrDefault()?.Name
                _text.Text = If(v Is Nothing OrElse key Is Nothing, "", Convert.ToString(v.Cells(key).Value))
                RaiseEvent RowSelected(Me, New RowSelectedEventArgs(v))
                RaiseEvent ValueChanged(Me, EventArgs.Empty)
            End Set
        End Property
        Public Property Value As Object
            Get
                ' The whole bound item of the picked row, and the box shows the first column,
                ' since this stub has no ValueMember or DisplayMember, unlike Infragistics.
                Return _selected?.ListObject
            End Get
            Set(v As Object)
                SelectedRow = Rows.FirstOrDefault(Function(r) Equals(r.ListObject, v))
            End Set
        End Property
    End Class
End Namespace
