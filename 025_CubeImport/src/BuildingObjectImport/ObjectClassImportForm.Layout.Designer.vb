Imports System.ComponentModel
Imports Infragistics.Win
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinListView
Imports Infragistics.Win.UltraWinTabControl

Namespace BuildingObjectImport
    Partial Class ObjectClassImportForm
        Inherits Form

        <System.Diagnostics.DebuggerStepThrough()>
        Private Sub InitializeComponent()
            Dim Appearance1 As New Infragistics.Win.Appearance
            Dim Appearance2 As New Infragistics.Win.Appearance
            Dim ValueListItem1 As New ValueListItem
            Dim UltraTab1 As New UltraTab
            Dim UltraTab2 As New UltraTab
            Dim Appearance3 As New Infragistics.Win.Appearance
            Dim ValueListItem2 As New ValueListItem
            Dim ValueListItem3 As New ValueListItem
            Dim UltraTab3 As New UltraTab
            Dim UltraTab4 As New UltraTab
            Dim Appearance4 As New Infragistics.Win.Appearance
            Dim ValueListItem4 As New ValueListItem
            Dim ValueListItem5 As New ValueListItem
            Dim Appearance5 As New Infragistics.Win.Appearance
            Dim ValueListItem6 As New ValueListItem
            Dim Appearance6 As New Infragistics.Win.Appearance
            Dim ValueListItem7 As New ValueListItem
            Me.utpcObjectClassesDropInfo = New UltraTabPageControl
            Me.tlpObjectClassesIn = New System.Windows.Forms.TableLayoutPanel
            Me.ulblObjectClassDropInfo = New UltraLabel
            Me.utpcObjectClassesList = New UltraTabPageControl
            Me.ulvObjectClassesIn = New UltraListView
            Me.utpcBuildingStoreyDropInfo = New UltraTabPageControl
            Me.tlpBuildingStoreysIn = New System.Windows.Forms.TableLayoutPanel
            Me.ulblBuildingStoreyDropInfo = New UltraLabel
            Me.utpcBuildingStoreyList = New UltraTabPageControl
            Me.ulvBuildingStoreysIn = New UltraListView
            Me.ulblHeader = New UltraLabel
            Me.uosFull = New UltraOptionSet
            Me.ucmdCancel = New UltraButton
            Me.ucmdImport = New UltraButton
            Me.UltraLabel1 = New UltraLabel
            Me.UltraLabel2 = New UltraLabel
            Me.scFilter = New System.Windows.Forms.SplitContainer
            Me.tlpObjectClasses = New System.Windows.Forms.TableLayoutPanel
            Me.ulvObjectClassesOut = New UltraListView
            Me.ulblObjectClassesDont = New UltraLabel
            Me.ulblObjectClassesDo = New UltraLabel
            Me.utcObjectClassesIn = New UltraTabControl
            Me.UltraTabSharedControlsPage1 = New UltraTabSharedControlsPage
            Me.uceAnnotations = New UltraCheckEditor
            Me.uceSpaceBoundaries = New UltraCheckEditor
            Me.panelObjectClassesHeader = New System.Windows.Forms.Panel
            Me.UltraLabel3 = New UltraLabel
            Me.uosObjectClasses = New UltraOptionSet
            Me.tlpBuildingStoreys = New System.Windows.Forms.TableLayoutPanel
            Me.ulvBuildingStoreysOut = New UltraListView
            Me.ulblBuildingStoreysDont = New UltraLabel
            Me.ulblBuildingStoreysDo = New UltraLabel
            Me.utcBuildingStoreysIn = New UltraTabControl
            Me.UltraTabSharedControlsPage2 = New UltraTabSharedControlsPage
            Me.panelBuildingStoreysHeader = New System.Windows.Forms.Panel
            Me.UltraLabel4 = New UltraLabel
            Me.uosBuildingStoreys = New UltraOptionSet
            Me.UltraLabel5 = New UltraLabel
            Me.uosPeek = New UltraOptionSet
            Me.uosFiltered = New UltraOptionSet
            Me.pbHeader = New System.Windows.Forms.PictureBox
            Me.ugbFilter = New UltraGroupBox
            Me.tlpMain = New System.Windows.Forms.TableLayoutPanel
            Me.panelHeader = New System.Windows.Forms.Panel
            Me.utpcObjectClassesDropInfo.SuspendLayout()
            Me.tlpObjectClassesIn.SuspendLayout()
            Me.utpcObjectClassesList.SuspendLayout()
            CType(Me.ulvObjectClassesIn, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.utpcBuildingStoreyDropInfo.SuspendLayout()
            Me.tlpBuildingStoreysIn.SuspendLayout()
            Me.utpcBuildingStoreyList.SuspendLayout()
            CType(Me.ulvBuildingStoreysIn, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.uosFull, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.scFilter.Panel1.SuspendLayout()
            Me.scFilter.Panel2.SuspendLayout()
            Me.scFilter.SuspendLayout()
            Me.tlpObjectClasses.SuspendLayout()
            CType(Me.ulvObjectClassesOut, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.utcObjectClassesIn, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.utcObjectClassesIn.SuspendLayout()
            CType(Me.uceAnnotations, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.uceSpaceBoundaries, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.panelObjectClassesHeader.SuspendLayout()
            CType(Me.uosObjectClasses, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.tlpBuildingStoreys.SuspendLayout()
            CType(Me.ulvBuildingStoreysOut, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.utcBuildingStoreysIn, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.utcBuildingStoreysIn.SuspendLayout()
            Me.panelBuildingStoreysHeader.SuspendLayout()
            CType(Me.uosBuildingStoreys, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.uosPeek, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.uosFiltered, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.pbHeader, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.ugbFilter, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.ugbFilter.SuspendLayout()
            Me.tlpMain.SuspendLayout()
            Me.panelHeader.SuspendLayout()
            Me.SuspendLayout()
            '
            'utpcObjectClassesDropInfo
            '
            Me.utpcObjectClassesDropInfo.Controls.Add(Me.tlpObjectClassesIn)
            Me.utpcObjectClassesDropInfo.Location = New System.Drawing.Point(0, 0)
            Me.utpcObjectClassesDropInfo.Name = "utpcObjectClassesDropInfo"
            Me.utpcObjectClassesDropInfo.Size = New System.Drawing.Size(298, 77)
            Me.utpcObjectClassesDropInfo.Tag = "objectclasses_dragdrop"
            '
            'tlpObjectClassesIn
            '
            Me.tlpObjectClassesIn.AllowDrop = True
            Me.tlpObjectClassesIn.BackColor = System.Drawing.Color.White
            Me.tlpObjectClassesIn.ColumnCount = 3
            Me.tlpObjectClassesIn.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
            Me.tlpObjectClassesIn.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
            Me.tlpObjectClassesIn.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
            Me.tlpObjectClassesIn.Controls.Add(Me.ulblObjectClassDropInfo, 1, 1)
            Me.tlpObjectClassesIn.Dock = System.Windows.Forms.DockStyle.Fill
            Me.tlpObjectClassesIn.Location = New System.Drawing.Point(0, 0)
            Me.tlpObjectClassesIn.Name = "tlpObjectClassesIn"
            Me.tlpObjectClassesIn.RowCount = 3
            Me.tlpObjectClassesIn.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
            Me.tlpObjectClassesIn.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 75.0!))
            Me.tlpObjectClassesIn.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
            Me.tlpObjectClassesIn.Size = New System.Drawing.Size(298, 77)
            Me.tlpObjectClassesIn.TabIndex = 0
            '
            'ulblObjectClassDropInfo
            '
            Me.ulblObjectClassDropInfo.AllowDrop = True
            Me.ulblObjectClassDropInfo.Dock = System.Windows.Forms.DockStyle.Fill
            Me.ulblObjectClassDropInfo.Location = New System.Drawing.Point(77, 4)
            Me.ulblObjectClassDropInfo.Name = "ulblObjectClassDropInfo"
            Me.ulblObjectClassDropInfo.Size = New System.Drawing.Size(144, 69)
            Me.ulblObjectClassDropInfo.StyleSetName = "heat"
            Me.ulblObjectClassDropInfo.TabIndex = 8
            Me.ulblObjectClassDropInfo.Text = "Drag Object Class Here"
            '
            'utpcObjectClassesList
            '
            Me.utpcObjectClassesList.Controls.Add(Me.ulvObjectClassesIn)
            Me.utpcObjectClassesList.Location = New System.Drawing.Point(-10000, -10000)
            Me.utpcObjectClassesList.Name = StringResources.StringResources.GetString(31656)
            Me.utpcObjectClassesList.Size = New System.Drawing.Size(298, 77)
            Me.utpcObjectClassesList.Tag = StringResources.StringResources.GetString(31702)
            '
            'ulvObjectClassesIn
            '
            Me.ulvObjectClassesIn.AllowDrop = True
            Me.ulvObjectClassesIn.Dock = System.Windows.Forms.DockStyle.Fill
            Me.ulvObjectClassesIn.Enabled = False
            Me.ulvObjectClassesIn.ItemSettings.AllowEdit = DefaultableBoolean.False
            Me.ulvObjectClassesIn.Location = New System.Drawing.Point(0, 0)
            Me.ulvObjectClassesIn.MainColumn.Sorting = Sorting.Ascending
            Me.ulvObjectClassesIn.Name = StringResources.StringResources.GetString(31714)
            Me.ulvObjectClassesIn.Size = New System.Drawing.Size(298, 77)
            Me.ulvObjectClassesIn.TabIndex = 1
            Me.ulvObjectClassesIn.Tag = StringResources.StringResources.GetString(31754)
            Me.ulvObjectClassesIn.Text = StringResources.StringResources.GetString(31768)
            Me.ulvObjectClassesIn.View = UltraListViewStyle.List
            Me.ulvObjectClassesIn.ViewSettingsList.ImageSize = New System.Drawing.Size(0, 0)
            Me.ulvObjectClassesIn.ViewSettingsList.MultiColumn = False
            '
            'utpcBuildingStoreyDropInfo
            '
            Me.utpcBuildingStoreyDropInfo.Controls.Add(Me.tlpBuildingStoreysIn)
            Me.utpcBuildingStoreyDropInfo.Location = New System.Drawing.Point(0, 0)
            Me.utpcBuildingStoreyDropInfo.Name = StringResources.StringResources.GetString(31800)
            Me.utpcBuildingStoreyDropInfo.Size = New System.Drawing.Size(298, 103)
            '
            'tlpBuildingStoreysIn
            '
            Me.tlpBuildingStoreysIn.AllowDrop = True
            Me.tlpBuildingStoreysIn.BackColor = System.Drawing.Color.White
            Me.tlpBuildingStoreysIn.ColumnCount = 3
            Me.tlpBuildingStoreysIn.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
            Me.tlpBuildingStoreysIn.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
            Me.tlpBuildingStoreysIn.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
            Me.tlpBuildingStoreysIn.Controls.Add(Me.ulblBuildingStoreyDropInfo, 1, 1)
            Me.tlpBuildingStoreysIn.Dock = System.Windows.Forms.DockStyle.Fill
            Me.tlpBuildingStoreysIn.Location = New System.Drawing.Point(0, 0)
            Me.tlpBuildingStoreysIn.Name = "tlpBuildingStoreysIn"
            Me.tlpBuildingStoreysIn.RowCount = 3
            Me.tlpBuildingStoreysIn.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
            Me.tlpBuildingStoreysIn.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 75.0!))
            Me.tlpBuildingStoreysIn.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
            Me.tlpBuildingStoreysIn.Size = New System.Drawing.Size(298, 103)
            Me.tlpBuildingStoreysIn.TabIndex = 0
            '
            'ulblBuildingStoreyDropInfo
            '
            Me.ulblBuildingStoreyDropInfo.AllowDrop = True
            Me.ulblBuildingStoreyDropInfo.Dock = System.Windows.Forms.DockStyle.Fill
            Me.ulblBuildingStoreyDropInfo.Location = New System.Drawing.Point(77, 17)
            Me.ulblBuildingStoreyDropInfo.Name = "ulblBuildingStoreyDropInfo"
            Me.ulblBuildingStoreyDropInfo.Size = New System.Drawing.Size(144, 69)
            Me.ulblBuildingStoreyDropInfo.StyleSetName = StringResources.StringResources.GetString(31956)
            Me.ulblBuildingStoreyDropInfo.TabIndex = 8
            Me.ulblBuildingStoreyDropInfo.Text = StringResources.StringResources.GetString(32012)
            '
            'utpcBuildingStoreyList
            '
            Me.utpcBuildingStoreyList.Controls.Add(Me.ulvBuildingStoreysIn)
            Me.utpcBuildingStoreyList.Location = New System.Drawing.Point(-10000, -10000)
            Me.utpcBuildingStoreyList.Name = StringResources.StringResources.GetString(32146)
            Me.utpcBuildingStoreyList.Size = New System.Drawing.Size(298, 103)
            '
            'ulvBuildingStoreysIn
            '
            Me.ulvBuildingStoreysIn.AllowDrop = True
            Me.ulvBuildingStoreysIn.Dock = System.Windows.Forms.DockStyle.Fill
            Me.ulvBuildingStoreysIn.Enabled = False
            Me.ulvBuildingStoreysIn.ItemSettings.AllowEdit = DefaultableBoolean.False
            Me.ulvBuildingStoreysIn.Location = New System.Drawing.Point(0, 0)
            Me.ulvBuildingStoreysIn.MainColumn.Sorting = Sorting.Ascending
            Me.ulvBuildingStoreysIn.Name = "ulvBuildingStoreysIn"
            Me.ulvBuildingStoreysIn.Size = New System.Drawing.Size(298, 103)
            Me.ulvBuildingStoreysIn.TabIndex = 1
            Me.ulvBuildingStoreysIn.Tag = "buildingstoreys_in"
            Me.ulvBuildingStoreysIn.Text = "object classes in"
            Me.ulvBuildingStoreysIn.View = UltraListViewStyle.List
            Me.ulvBuildingStoreysIn.ViewSettingsList.ImageSize = New System.Drawing.Size(0, 0)
            Me.ulvBuildingStoreysIn.ViewSettingsList.MultiColumn = False
            '
            'ulblHeader
            '
            Me.ulblHeader.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Appearance1.BackColor = System.Drawing.Color.LightYellow
            Appearance1.TextVAlignAsString = "Bottom"
            Me.ulblHeader.Appearance = Appearance1
            Me.ulblHeader.Location = New System.Drawing.Point(40, 0)
            Me.ulblHeader.Name = "ulblHeader"
            Me.ulblHeader.Padding = New System.Drawing.Size(5, 3)
            Me.ulblHeader.Size = New System.Drawing.Size(608, 50)
            Me.ulblHeader.StyleSetName = "heat"
            Me.ulblHeader.TabIndex = 0
            Me.ulblHeader.Text = "Specify import parameters"
            '
            'uosFull
            '
            Me.uosFull.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Appearance2.BackColor = System.Drawing.Color.Transparent
            Appearance2.FontData.BoldAsString = StringResources.StringResources.GetString(32382)
            Me.uosFull.Appearance = Appearance2
            Me.uosFull.BackColor = System.Drawing.Color.Transparent
            Me.uosFull.BackColorInternal = System.Drawing.Color.Transparent
            Me.uosFull.BorderStyle = UIElementBorderStyle.None
            ValueListItem1.DataValue = StringResources.StringResources.GetString(32394)
            ValueListItem1.DisplayText = StringResources.StringResources.GetString(32406)
            Me.uosFull.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem1})
            Me.uosFull.Location = New System.Drawing.Point(10, 60)
            Me.uosFull.Margin = New System.Windows.Forms.Padding(10, 10, 0, 0)
            Me.uosFull.Name = StringResources.StringResources.GetString(32418)
            Me.uosFull.Size = New System.Drawing.Size(641, 24)
            Me.uosFull.StyleSetName = StringResources.StringResources.GetString(32436)
            Me.uosFull.TabIndex = 0
            '
            'ucmdCancel
            '
            Me.ucmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.ucmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.ucmdCancel.Location = New System.Drawing.Point(562, 612)
            Me.ucmdCancel.Name = "ucmdCancel"
            Me.ucmdCancel.Size = New System.Drawing.Size(75, 23)
            Me.ucmdCancel.TabIndex = 1
            Me.ucmdCancel.Text = "Cancel"
            '
            'ucmdImport
            '
            Me.ucmdImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.ucmdImport.Location = New System.Drawing.Point(481, 612)
            Me.ucmdImport.Name = "ucmdImport"
            Me.ucmdImport.Size = New System.Drawing.Size(75, 23)
            Me.ucmdImport.TabIndex = 0
            Me.ucmdImport.Text = "Import"
            '
            'UltraLabel1
            '
            Me.UltraLabel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.UltraLabel1.Location = New System.Drawing.Point(23, 84)
            Me.UltraLabel1.Margin = New System.Windows.Forms.Padding(23, 0, 3, 3)
            Me.UltraLabel1.Name = StringResources.StringResources.GetString(32566)
            Me.UltraLabel1.Size = New System.Drawing.Size(625, 30)
            Me.UltraLabel1.TabIndex = 3
            Me.UltraLabel1.Text = StringResources.StringResources.GetString(32592)
            '
            'UltraLabel2
            '
            Me.UltraLabel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.UltraLabel2.Location = New System.Drawing.Point(23, 138)
            Me.UltraLabel2.Margin = New System.Windows.Forms.Padding(23, 0, 3, 3)
            Me.UltraLabel2.Name = StringResources.StringResources.GetString(32692)
            Me.UltraLabel2.Size = New System.Drawing.Size(625, 30)
            Me.UltraLabel2.TabIndex = 3
            Me.UltraLabel2.Text = StringResources.StringResources.GetString(32718)
            '
            'scFilter
            '
            Me.scFilter.BackColor = System.Drawing.SystemColors.ControlDark
            Me.scFilter.Dock = System.Windows.Forms.DockStyle.Fill
            Me.scFilter.Location = New System.Drawing.Point(2, 18)
            Me.scFilter.Name = StringResources.StringResources.GetString(32876)
            Me.scFilter.Orientation = System.Windows.Forms.Orientation.Horizontal
            '
            'scFilter.Panel1
            '
            Me.scFilter.Panel1.BackColor = System.Drawing.SystemColors.Control
            Me.scFilter.Panel1.Controls.Add(Me.tlpObjectClasses)
            Me.scFilter.Panel1MinSize = 30
            '
            'scFilter.Panel2
            '
            Me.scFilter.Panel2.BackColor = System.Drawing.SystemColors.Control
            Me.scFilter.Panel2.Controls.Add(Me.tlpBuildingStoreys)
            Me.scFilter.Panel2MinSize = 30
            Me.scFilter.Size = New System.Drawing.Size(627, 340)
            Me.scFilter.SplitterDistance = 179
            Me.scFilter.SplitterWidth = 2
            Me.scFilter.TabIndex = 4
            '
            'tlpObjectClasses
            '
            Me.tlpObjectClasses.ColumnCount = 3
            Me.tlpObjectClasses.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
            Me.tlpObjectClasses.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
            Me.tlpObjectClasses.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
            Me.tlpObjectClasses.Controls.Add(Me.ulvObjectClassesOut, 0, 2)
            Me.tlpObjectClasses.Controls.Add(Me.ulblObjectClassesDont, 0, 1)
            Me.tlpObjectClasses.Controls.Add(Me.ulblObjectClassesDo, 2, 1)
            Me.tlpObjectClasses.Controls.Add(Me.utcObjectClassesIn, 2, 2)
            Me.tlpObjectClasses.Controls.Add(Me.uceAnnotations, 2, 3)
            Me.tlpObjectClasses.Controls.Add(Me.uceSpaceBoundaries, 2, 4)
            Me.tlpObjectClasses.Controls.Add(Me.panelObjectClassesHeader, 0, 0)
            Me.tlpObjectClasses.Dock = System.Windows.Forms.DockStyle.Fill
            Me.tlpObjectClasses.Location = New System.Drawing.Point(0, 0)
            Me.tlpObjectClasses.Name = "tlpObjectClasses"
            Me.tlpObjectClasses.RowCount = 5
            Me.tlpObjectClasses.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
            Me.tlpObjectClasses.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
            Me.tlpObjectClasses.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.tlpObjectClasses.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tlpObjectClasses.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tlpObjectClasses.Size = New System.Drawing.Size(627, 179)
            Me.tlpObjectClasses.TabIndex = 2
            '
            'ulvObjectClassesOut
            '
            Me.ulvObjectClassesOut.AllowDrop = True
            Me.ulvObjectClassesOut.Dock = System.Windows.Forms.DockStyle.Fill
            Me.ulvObjectClassesOut.ItemSettings.AllowEdit = DefaultableBoolean.False
            Me.ulvObjectClassesOut.Location = New System.Drawing.Point(3, 53)
            Me.ulvObjectClassesOut.MainColumn.Sorting = Sorting.Ascending
            Me.ulvObjectClassesOut.Name = "ulvObjectClassesOut"
            Me.tlpObjectClasses.SetRowSpan(Me.ulvObjectClassesOut, 3)
            Me.ulvObjectClassesOut.Size = New System.Drawing.Size(297, 123)
            Me.ulvObjectClassesOut.TabIndex = 0
            Me.ulvObjectClassesOut.Tag = "objectclasses_out"
            Me.ulvObjectClassesOut.View = UltraListViewStyle.List
            Me.ulvObjectClassesOut.ViewSettingsList.ImageSize = New System.Drawing.Size(0, 0)
            Me.ulvObjectClassesOut.ViewSettingsList.MultiColumn = False
            '
            'ulblObjectClassesDont
            '
            Me.ulblObjectClassesDont.Dock = System.Windows.Forms.DockStyle.Fill
            Me.ulblObjectClassesDont.Location = New System.Drawing.Point(3, 33)
            Me.ulblObjectClassesDont.Name = "ulblObjectClassesDont"
            Me.ulblObjectClassesDont.Size = New System.Drawing.Size(297, 14)
            Me.ulblObjectClassesDont.TabIndex = 3
            Me.ulblObjectClassesDont.Text = "Doesn't have Object Class:"
            '
            'ulblObjectClassesDo
            '
            Me.ulblObjectClassesDo.Dock = System.Windows.Forms.DockStyle.Fill
            Me.ulblObjectClassesDo.Location = New System.Drawing.Point(326, 33)
            Me.ulblObjectClassesDo.Name = StringResources.StringResources.GetString(33064)
            Me.ulblObjectClassesDo.Size = New System.Drawing.Size(298, 14)
            Me.ulblObjectClassesDo.TabIndex = 3
            Me.ulblObjectClassesDo.Text = StringResources.StringResources.GetString(33106)
            '
            'utcObjectClassesIn
            '
            Me.utcObjectClassesIn.Controls.Add(Me.UltraTabSharedControlsPage1)
            Me.utcObjectClassesIn.Controls.Add(Me.utpcObjectClassesDropInfo)
            Me.utcObjectClassesIn.Controls.Add(Me.utpcObjectClassesList)
            Me.utcObjectClassesIn.Dock = System.Windows.Forms.DockStyle.Fill
            Me.utcObjectClassesIn.Location = New System.Drawing.Point(326, 53)
            Me.utcObjectClassesIn.Name = StringResources.StringResources.GetString(33122)
            Me.utcObjectClassesIn.SharedControlsPage = Me.UltraTabSharedControlsPage1
            Me.utcObjectClassesIn.Size = New System.Drawing.Size(298, 77)
            Me.utcObjectClassesIn.Style = UltraTabControlStyle.Wizard
            Me.utcObjectClassesIn.StyleSetName = "heat"
            Me.utcObjectClassesIn.TabIndex = 4
            UltraTab1.Key = StringResources.StringResources.GetString(33200)
            UltraTab1.TabPage = Me.utpcObjectClassesDropInfo
            UltraTab1.Text = StringResources.StringResources.GetString(33212)
            UltraTab2.Key = StringResources.StringResources.GetString(33224)
            UltraTab2.TabPage = Me.utpcObjectClassesList
            UltraTab2.Text = StringResources.StringResources.GetString(33236)
            Me.utcObjectClassesIn.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab1, UltraTab2})
            '
            'UltraTabSharedControlsPage1
            '
            Me.UltraTabSharedControlsPage1.Location = New System.Drawing.Point(-10000, -10000)
            Me.UltraTabSharedControlsPage1.Name = StringResources.StringResources.GetString(33248)
            Me.UltraTabSharedControlsPage1.Size = New System.Drawing.Size(298, 77)
            '
            'uceAnnotations
            '
            Me.uceAnnotations.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.uceAnnotations.Enabled = False
            Me.uceAnnotations.Location = New System.Drawing.Point(326, 136)
            Me.uceAnnotations.Name = "uceAnnotations"
            Me.uceAnnotations.Size = New System.Drawing.Size(298, 20)
            Me.uceAnnotations.TabIndex = 5
            Me.uceAnnotations.Text = "Annotations"
            '
            'uceSpaceBoundaries
            '
            Me.uceSpaceBoundaries.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.uceSpaceBoundaries.Checked = True
            Me.uceSpaceBoundaries.CheckState = System.Windows.Forms.CheckState.Checked
            Me.uceSpaceBoundaries.Enabled = False
            Me.uceSpaceBoundaries.Location = New System.Drawing.Point(326, 162)
            Me.uceSpaceBoundaries.Name = "uceSpaceBoundaries"
            Me.uceSpaceBoundaries.Size = New System.Drawing.Size(298, 14)
            Me.uceSpaceBoundaries.TabIndex = 5
            Me.uceSpaceBoundaries.Text = "Space Boundaries"
            '
            'panelObjectClassesHeader
            '
            Me.tlpObjectClasses.SetColumnSpan(Me.panelObjectClassesHeader, 3)
            Me.panelObjectClassesHeader.Controls.Add(Me.UltraLabel3)
            Me.panelObjectClassesHeader.Controls.Add(Me.uosObjectClasses)
            Me.panelObjectClassesHeader.Dock = System.Windows.Forms.DockStyle.Fill
            Me.panelObjectClassesHeader.Location = New System.Drawing.Point(3, 3)
            Me.panelObjectClassesHeader.Name = "panelObjectClassesHeader"
            Me.panelObjectClassesHeader.Size = New System.Drawing.Size(621, 24)
            Me.panelObjectClassesHeader.TabIndex = 6
            '
            'UltraLabel3
            '
            Appearance3.FontData.BoldAsString = "True"
            Appearance3.TextVAlignAsString = "Bottom"
            Me.UltraLabel3.Appearance = Appearance3
            Me.UltraLabel3.Location = New System.Drawing.Point(5, -3)
            Me.UltraLabel3.Name = "UltraLabel3"
            Me.UltraLabel3.Size = New System.Drawing.Size(100, 27)
            Me.UltraLabel3.TabIndex = 0
            Me.UltraLabel3.Text = "Populate"
            '
            'uosObjectClasses
            '
            Me.uosObjectClasses.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.uosObjectClasses.BorderStyle = UIElementBorderStyle.None
            Me.uosObjectClasses.CheckedIndex = 0
            ValueListItem2.DataValue = "Item1"
            ValueListItem2.DisplayText = "data"
            ValueListItem3.DataValue = "Item2"
            ValueListItem3.DisplayText = "definition"
            Me.uosObjectClasses.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem2, ValueListItem3})
            Me.uosObjectClasses.ItemSpacingHorizontal = 30
            Me.uosObjectClasses.ItemSpacingVertical = 15
            Me.uosObjectClasses.Location = New System.Drawing.Point(111, -3)
            Me.uosObjectClasses.Margin = New System.Windows.Forms.Padding(0)
            Me.uosObjectClasses.Name = StringResources.StringResources.GetString(33664)
            Me.uosObjectClasses.Size = New System.Drawing.Size(513, 27)
            Me.uosObjectClasses.TabIndex = 0
            Me.uosObjectClasses.Text = "Import:"
            '
            'tlpBuildingStoreys
            '
            Me.tlpBuildingStoreys.ColumnCount = 3
            Me.tlpBuildingStoreys.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
            Me.tlpBuildingStoreys.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
            Me.tlpBuildingStoreys.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
            Me.tlpBuildingStoreys.Controls.Add(Me.ulvBuildingStoreysOut, 0, 2)
            Me.tlpBuildingStoreys.Controls.Add(Me.ulblBuildingStoreysDont, 0, 1)
            Me.tlpBuildingStoreys.Controls.Add(Me.ulblBuildingStoreysDo, 2, 1)
            Me.tlpBuildingStoreys.Controls.Add(Me.utcBuildingStoreysIn, 2, 2)
            Me.tlpBuildingStoreys.Controls.Add(Me.panelBuildingStoreysHeader, 0, 0)
            Me.tlpBuildingStoreys.Dock = System.Windows.Forms.DockStyle.Fill
            Me.tlpBuildingStoreys.Location = New System.Drawing.Point(0, 0)
            Me.tlpBuildingStoreys.Name = "tlpBuildingStoreys"
            Me.tlpBuildingStoreys.RowCount = 3
            Me.tlpBuildingStoreys.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
            Me.tlpBuildingStoreys.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
            Me.tlpBuildingStoreys.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.tlpBuildingStoreys.Size = New System.Drawing.Size(627, 159)
            Me.tlpBuildingStoreys.TabIndex = 4
            '
            'ulvBuildingStoreysOut
            '
            Me.ulvBuildingStoreysOut.AllowDrop = True
            Me.ulvBuildingStoreysOut.Dock = System.Windows.Forms.DockStyle.Fill
            Me.ulvBuildingStoreysOut.Enabled = False
            Me.ulvBuildingStoreysOut.ItemSettings.AllowEdit = DefaultableBoolean.False
            Me.ulvBuildingStoreysOut.Location = New System.Drawing.Point(3, 53)
            Me.ulvBuildingStoreysOut.MainColumn.Sorting = Sorting.Ascending
            Me.ulvBuildingStoreysOut.Name = StringResources.StringResources.GetString(33750)
            Me.ulvBuildingStoreysOut.Size = New System.Drawing.Size(297, 103)
            Me.ulvBuildingStoreysOut.TabIndex = 0
            Me.ulvBuildingStoreysOut.Tag = "buildingstoreys_out"
            Me.ulvBuildingStoreysOut.Text = "object classes out"
            Me.ulvBuildingStoreysOut.View = UltraListViewStyle.List
            Me.ulvBuildingStoreysOut.ViewSettingsList.ImageSize = New System.Drawing.Size(0, 0)
            Me.ulvBuildingStoreysOut.ViewSettingsList.MultiColumn = False
            '
            'ulblBuildingStoreysDont
            '
            Me.ulblBuildingStoreysDont.Dock = System.Windows.Forms.DockStyle.Fill
            Me.ulblBuildingStoreysDont.Location = New System.Drawing.Point(3, 33)
            Me.ulblBuildingStoreysDont.Name = "ulblBuildingStoreysDont"
            Me.ulblBuildingStoreysDont.Size = New System.Drawing.Size(297, 14)
            Me.ulblBuildingStoreysDont.TabIndex = 4
            Me.ulblBuildingStoreysDont.Text = StringResources.StringResources.GetString(33894)
            '
            'ulblBuildingStoreysDo
            '
            Me.ulblBuildingStoreysDo.Location = New System.Drawing.Point(326, 33)
            Me.ulblBuildingStoreysDo.Name = "ulblBuildingStoreysDo"
            Me.ulblBuildingStoreysDo.Size = New System.Drawing.Size(280, 14)
            Me.ulblBuildingStoreysDo.TabIndex = 4
            Me.ulblBuildingStoreysDo.Text = "Has Object Class:"
            '
            'utcBuildingStoreysIn
            '
            Me.utcBuildingStoreysIn.AllowDrop = True
            Me.utcBuildingStoreysIn.Controls.Add(Me.UltraTabSharedControlsPage2)
            Me.utcBuildingStoreysIn.Controls.Add(Me.utpcBuildingStoreyDropInfo)
            Me.utcBuildingStoreysIn.Controls.Add(Me.utpcBuildingStoreyList)
            Me.utcBuildingStoreysIn.Dock = System.Windows.Forms.DockStyle.Fill
            Me.utcBuildingStoreysIn.Location = New System.Drawing.Point(326, 53)
            Me.utcBuildingStoreysIn.Name = "utcBuildingStoreysIn"
            Me.utcBuildingStoreysIn.SharedControlsPage = Me.UltraTabSharedControlsPage2
            Me.utcBuildingStoreysIn.Size = New System.Drawing.Size(298, 103)
            Me.utcBuildingStoreysIn.Style = UltraTabControlStyle.Wizard
            Me.utcBuildingStoreysIn.StyleSetName = "heat"
            Me.utcBuildingStoreysIn.TabIndex = 5
            UltraTab3.Key = StringResources.StringResources.GetString(34066)
            UltraTab3.TabPage = Me.utpcBuildingStoreyDropInfo
            UltraTab3.Text = StringResources.StringResources.GetString(34078)
            UltraTab4.Key = StringResources.StringResources.GetString(34090)
            UltraTab4.TabPage = Me.utpcBuildingStoreyList
            UltraTab4.Text = StringResources.StringResources.GetString(34102)
            Me.utcBuildingStoreysIn.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab3, UltraTab4})
            '
            'UltraTabSharedControlsPage2
            '
            Me.UltraTabSharedControlsPage2.Location = New System.Drawing.Point(-10000, -10000)
            Me.UltraTabSharedControlsPage2.Name = "UltraTabSharedControlsPage2"
            Me.UltraTabSharedControlsPage2.Size = New System.Drawing.Size(298, 103)
            '
            'panelBuildingStoreysHeader
            '
            Me.tlpBuildingStoreys.SetColumnSpan(Me.panelBuildingStoreysHeader, 3)
            Me.panelBuildingStoreysHeader.Controls.Add(Me.UltraLabel4)
            Me.panelBuildingStoreysHeader.Controls.Add(Me.uosBuildingStoreys)
            Me.panelBuildingStoreysHeader.Dock = System.Windows.Forms.DockStyle.Fill
            Me.panelBuildingStoreysHeader.Location = New System.Drawing.Point(3, 3)
            Me.panelBuildingStoreysHeader.Name = "panelBuildingStoreysHeader"
            Me.panelBuildingStoreysHeader.Size = New System.Drawing.Size(621, 24)
            Me.panelBuildingStoreysHeader.TabIndex = 6
            '
            'UltraLabel4
            '
            Appearance4.FontData.BoldAsString = StringResources.StringResources.GetString(34228)
            Appearance4.TextVAlignAsString = StringResources.StringResources.GetString(34240)
            Me.UltraLabel4.Appearance = Appearance4
            Me.UltraLabel4.Location = New System.Drawing.Point(5, -3)
            Me.UltraLabel4.Name = StringResources.StringResources.GetString(34256)
            Me.UltraLabel4.Size = New System.Drawing.Size(100, 27)
            Me.UltraLabel4.TabIndex = 2
            Me.UltraLabel4.Text = StringResources.StringResources.GetString(34282)
            '
            'uosBuildingStoreys
            '
            Me.uosBuildingStoreys.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.uosBuildingStoreys.BorderStyle = UIElementBorderStyle.None
            Me.uosBuildingStoreys.CheckedIndex = 0
            ValueListItem4.DataValue = "Item1"
            ValueListItem4.DisplayText = "all"
            ValueListItem5.DataValue = "Item2"
            ValueListItem5.DisplayText = "visible"
            Me.uosBuildingStoreys.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem4, ValueListItem5})
            Me.uosBuildingStoreys.ItemSpacingHorizontal = 30
            Me.uosBuildingStoreys.ItemSpacingVertical = 15
            Me.uosBuildingStoreys.Location = New System.Drawing.Point(111, -3)
            Me.uosBuildingStoreys.Margin = New System.Windows.Forms.Padding(0)
            Me.uosBuildingStoreys.Name = "uosBuildingStoreys"
            Me.uosBuildingStoreys.Size = New System.Drawing.Size(513, 27)
            Me.uosBuildingStoreys.TabIndex = 0
            Me.uosBuildingStoreys.Text = "Import:"
            '
            'UltraLabel5
            '
            Me.UltraLabel5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.UltraLabel5.Location = New System.Drawing.Point(23, 191)
            Me.UltraLabel5.Margin = New System.Windows.Forms.Padding(23, 0, 3, 3)
            Me.UltraLabel5.Name = "UltraLabel5"
            Me.UltraLabel5.Size = New System.Drawing.Size(625, 30)
            Me.UltraLabel5.TabIndex = 3
            Me.UltraLabel5.Text = "Select import specification:"
            '
            'uosPeek
            '
            Me.uosPeek.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Appearance5.BackColor = System.Drawing.Color.Transparent
            Appearance5.FontData.BoldAsString = StringResources.StringResources.GetString(34634)
            Me.uosPeek.Appearance = Appearance5
            Me.uosPeek.BackColor = System.Drawing.Color.Transparent
            Me.uosPeek.BackColorInternal = System.Drawing.Color.Transparent
            Me.uosPeek.BorderStyle = UIElementBorderStyle.None
            ValueListItem6.DataValue = "Item1"
            ValueListItem6.DisplayText = "off"
            Me.uosPeek.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem6})
            Me.uosPeek.Location = New System.Drawing.Point(10, 171)
            Me.uosPeek.Margin = New System.Windows.Forms.Padding(10, 0, 0, 0)
            Me.uosPeek.Name = "uosPeek"
            Me.uosPeek.Size = New System.Drawing.Size(641, 20)
            Me.uosPeek.StyleSetName = "heat"
            Me.uosPeek.TabIndex = 2
            '
            'uosFiltered
            '
            Me.uosFiltered.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Appearance6.BackColor = System.Drawing.Color.Transparent
            Appearance6.FontData.BoldAsString = StringResources.StringResources.GetString(34738)
            Me.uosFiltered.Appearance = Appearance6
            Me.uosFiltered.BackColor = System.Drawing.Color.Transparent
            Me.uosFiltered.BackColorInternal = System.Drawing.Color.Transparent
            Me.uosFiltered.BorderStyle = UIElementBorderStyle.None
            Me.uosFiltered.CheckedIndex = 0
            ValueListItem7.DataValue = StringResources.StringResources.GetString(34750)
            ValueListItem7.DisplayText = StringResources.StringResources.GetString(34770)
            Me.uosFiltered.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem7})
            Me.uosFiltered.Location = New System.Drawing.Point(10, 117)
            Me.uosFiltered.Margin = New System.Windows.Forms.Padding(10, 0, 0, 0)
            Me.uosFiltered.Name = "uosFiltered"
            Me.uosFiltered.Size = New System.Drawing.Size(641, 21)
            Me.uosFiltered.StyleSetName = "heat"
            Me.uosFiltered.TabIndex = 1
            Me.uosFiltered.Text = "(None)"
            '
            'pbHeader
            '
            Me.pbHeader.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.pbHeader.BackColor = System.Drawing.Color.LightYellow
            Me.pbHeader.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
            Me.pbHeader.Image = My.Resources.Resources.warning_32
            Me.pbHeader.InitialImage = Nothing
            Me.pbHeader.Location = New System.Drawing.Point(0, 0)
            Me.pbHeader.Margin = New System.Windows.Forms.Padding(0)
            Me.pbHeader.Name = "pbHeader"
            Me.pbHeader.Size = New System.Drawing.Size(40, 50)
            Me.pbHeader.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
            Me.pbHeader.TabIndex = 5
            Me.pbHeader.TabStop = False
            '
            'ugbFilter
            '
            Me.ugbFilter.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.ugbFilter.Controls.Add(Me.scFilter)
            Me.ugbFilter.Location = New System.Drawing.Point(10, 244)
            Me.ugbFilter.Margin = New System.Windows.Forms.Padding(10, 20, 10, 5)
            Me.ugbFilter.Name = "ugbFilter"
            Me.ugbFilter.Size = New System.Drawing.Size(631, 360)
            Me.ugbFilter.TabIndex = 6
            Me.ugbFilter.Text = "Filter"
            Me.ugbFilter.ViewStyle = GroupBoxViewStyle.Office2003
            '
            'tlpMain
            '
            Me.tlpMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.tlpMain.ColumnCount = 1
            Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.tlpMain.Controls.Add(Me.panelHeader, 0, 0)
            Me.tlpMain.Controls.Add(Me.ugbFilter, 0, 7)
            Me.tlpMain.Controls.Add(Me.uosFull, 0, 1)
            Me.tlpMain.Controls.Add(Me.UltraLabel5, 0, 6)
            Me.tlpMain.Controls.Add(Me.uosPeek, 0, 5)
            Me.tlpMain.Controls.Add(Me.uosFiltered, 0, 3)
            Me.tlpMain.Controls.Add(Me.UltraLabel1, 0, 2)
            Me.tlpMain.Controls.Add(Me.UltraLabel2, 0, 4)
            Me.tlpMain.Location = New System.Drawing.Point(0, 0)
            Me.tlpMain.Margin = New System.Windows.Forms.Padding(0)
            Me.tlpMain.Name = "tlpMain"
            Me.tlpMain.RowCount = 8
            Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.tlpMain.Size = New System.Drawing.Size(651, 609)
            Me.tlpMain.TabIndex = 7
            '
            'panelHeader
            '
            Me.panelHeader.BackColor = System.Drawing.Color.LightYellow
            Me.panelHeader.Controls.Add(Me.ulblHeader)
            Me.panelHeader.Controls.Add(Me.pbHeader)
            Me.panelHeader.Dock = System.Windows.Forms.DockStyle.Fill
            Me.panelHeader.Location = New System.Drawing.Point(0, 0)
            Me.panelHeader.Margin = New System.Windows.Forms.Padding(0)
            Me.panelHeader.Name = StringResources.StringResources.GetString(34978)
            Me.panelHeader.Size = New System.Drawing.Size(651, 50)
            Me.panelHeader.TabIndex = 0
            '
            'SetupSBImportParametersForm
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.CancelButton = Me.ucmdCancel
            Me.ClientSize = New System.Drawing.Size(650, 642)
            Me.Controls.Add(Me.tlpMain)
            Me.Controls.Add(Me.ucmdImport)
            Me.Controls.Add(Me.ucmdCancel)
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "SetupSBImportParametersForm"
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.Text = "Import Space Boundary Parameters"
            Me.utpcObjectClassesDropInfo.ResumeLayout(False)
            Me.tlpObjectClassesIn.ResumeLayout(False)
            Me.utpcObjectClassesList.ResumeLayout(False)
            CType(Me.ulvObjectClassesIn, System.ComponentModel.ISupportInitialize).EndInit()
            Me.utpcBuildingStoreyDropInfo.ResumeLayout(False)
            Me.tlpBuildingStoreysIn.ResumeLayout(False)
            Me.utpcBuildingStoreyList.ResumeLayout(False)
            CType(Me.ulvBuildingStoreysIn, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.uosFull, System.ComponentModel.ISupportInitialize).EndInit()
            Me.scFilter.Panel1.ResumeLayout(False)
            Me.scFilter.Panel2.ResumeLayout(False)
            Me.scFilter.ResumeLayout(False)
            Me.tlpObjectClasses.ResumeLayout(False)
            CType(Me.ulvObjectClassesOut, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.utcObjectClassesIn, System.ComponentModel.ISupportInitialize).EndInit()
            Me.utcObjectClassesIn.ResumeLayout(False)
            CType(Me.uceAnnotations, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.uceSpaceBoundaries, System.ComponentModel.ISupportInitialize).EndInit()
            Me.panelObjectClassesHeader.ResumeLayout(False)
            CType(Me.uosObjectClasses, System.ComponentModel.ISupportInitialize).EndInit()
            Me.tlpBuildingStoreys.ResumeLayout(False)
            CType(Me.ulvBuildingStoreysOut, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.utcBuildingStoreysIn, System.ComponentModel.ISupportInitialize).EndInit()
            Me.utcBuildingStoreysIn.ResumeLayout(False)
            Me.panelBuildingStoreysHeader.ResumeLayout(False)
            CType(Me.uosBuildingStoreys, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.uosPeek, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.uosFiltered, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.pbHeader, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.ugbFilter, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ugbFilter.ResumeLayout(False)
            Me.tlpMain.ResumeLayout(False)
            Me.panelHeader.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub

    End Class
End Namespace
