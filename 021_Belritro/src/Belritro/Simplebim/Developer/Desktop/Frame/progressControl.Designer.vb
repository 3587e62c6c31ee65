Namespace Belritro.Simplebim.Developer.Desktop.Frame
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class progressControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(progressControl))
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraGridBand1 As Infragistics.Win.UltraWinGrid.UltraGridBand = New Infragistics.Win.UltraWinGrid.UltraGridBand("Band 0", -1)
        Dim UltraGridColumn1 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Value")
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraGridColumn2 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Name")
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraDataColumn1 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Value")
        Dim UltraDataColumn2 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Name")
        Me.tlpProgress = New System.Windows.Forms.TableLayoutPanel()
        Me.ulblSubInfo = New Infragistics.Win.Misc.UltraLabel()
        Me.ulblInfo = New Infragistics.Win.Misc.UltraLabel()
        Me.ugSteps = New Infragistics.Win.UltraWinGrid.UltraGrid()
        Me.udsSteps = New Infragistics.Win.UltraWinDataSource.UltraDataSource(Me.components)
        Me.ulblHeader = New Infragistics.Win.Misc.UltraLabel()
        Me.upbOverallProgress = New Infragistics.Win.UltraWinProgressBar.UltraProgressBar()
        Me.ugbProgress = New Infragistics.Win.Misc.UltraGroupBox()
        Me.tlpProgress.SuspendLayout()
        CType(Me.ugSteps, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udsSteps, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ugbProgress, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ugbProgress.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlpProgress
        '
        Me.tlpProgress.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me.tlpProgress, "tlpProgress")
        Me.tlpProgress.Controls.Add(Me.ulblSubInfo, 2, 3)
        Me.tlpProgress.Controls.Add(Me.ulblInfo, 0, 3)
        Me.tlpProgress.Controls.Add(Me.ugSteps, 0, 1)
        Me.tlpProgress.Controls.Add(Me.ulblHeader, 0, 0)
        Me.tlpProgress.Controls.Add(Me.upbOverallProgress, 0, 2)
        Me.tlpProgress.Name = "tlpProgress"
        '
        'ulblSubInfo
        '
        resources.ApplyResources(Appearance1, "Appearance1")
        Me.ulblSubInfo.Appearance = Appearance1
        resources.ApplyResources(Me.ulblSubInfo, "ulblSubInfo")
        Me.ulblSubInfo.Name = "ulblSubInfo"
        Me.ulblSubInfo.StyleSetName = ""
        '
        'ulblInfo
        '
        Me.tlpProgress.SetColumnSpan(Me.ulblInfo, 2)
        resources.ApplyResources(Me.ulblInfo, "ulblInfo")
        Me.ulblInfo.Name = "ulblInfo"
        Me.ulblInfo.StyleSetName = ""
        '
        'ugSteps
        '
        Me.tlpProgress.SetColumnSpan(Me.ugSteps, 3)
        Me.ugSteps.DataSource = Me.udsSteps
        Me.ugSteps.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ExtendLastColumn
        Appearance2.ImageVAlign = Infragistics.Win.VAlign.Middle
        UltraGridColumn1.CellAppearance = Appearance2
        UltraGridColumn1.Header.Editor = Nothing
        UltraGridColumn1.Header.VisiblePosition = 0
        UltraGridColumn1.RowLayoutColumnInfo.LabelPosition = Infragistics.Win.UltraWinGrid.LabelPosition.None
        UltraGridColumn1.RowLayoutColumnInfo.PreferredCellSize = New System.Drawing.Size(32, 32)
        resources.ApplyResources(Appearance3, "Appearance3")
        UltraGridColumn2.CellAppearance = Appearance3
        UltraGridColumn2.Header.Editor = Nothing
        UltraGridColumn2.Header.VisiblePosition = 1
        UltraGridColumn2.RowLayoutColumnInfo.LabelPosition = Infragistics.Win.UltraWinGrid.LabelPosition.None
        UltraGridBand1.Columns.AddRange(New Object() {UltraGridColumn1, UltraGridColumn2})
        UltraGridBand1.RowLayoutStyle = Infragistics.Win.UltraWinGrid.RowLayoutStyle.GroupLayout
        Me.ugSteps.DisplayLayout.BandsSerializer.Add(UltraGridBand1)
        Me.ugSteps.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        Me.ugSteps.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.[False]
        Me.ugSteps.DisplayLayout.MaxColScrollRegions = 1
        Me.ugSteps.DisplayLayout.MaxRowScrollRegions = 1
        Me.ugSteps.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
        Me.ugSteps.DisplayLayout.Override.CellPadding = 0
        Me.ugSteps.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
        Me.ugSteps.DisplayLayout.Override.RowSizing = Infragistics.Win.UltraWinGrid.RowSizing.Fixed
        Me.ugSteps.DisplayLayout.Override.RowSpacingAfter = 7
        Me.ugSteps.DisplayLayout.Override.RowSpacingBefore = 0
        Me.ugSteps.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.ugSteps.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
        resources.ApplyResources(Me.ugSteps, "ugSteps")
        Me.ugSteps.Name = "ugSteps"
        Me.ugSteps.StyleSetName = ""
        '
        'udsSteps
        '
        UltraDataColumn1.DataType = GetType(System.Drawing.Image)
        Me.udsSteps.Band.Columns.AddRange(New Object() {UltraDataColumn1, UltraDataColumn2})
        '
        'ulblHeader
        '
        Me.tlpProgress.SetColumnSpan(Me.ulblHeader, 3)
        resources.ApplyResources(Me.ulblHeader, "ulblHeader")
        Me.ulblHeader.ImageSize = New System.Drawing.Size(24, 24)
        Me.ulblHeader.Name = "ulblHeader"
        Me.ulblHeader.StyleSetName = ""
        Me.ulblHeader.WrapText = False
        '
        'upbOverallProgress
        '
        resources.ApplyResources(Me.upbOverallProgress, "upbOverallProgress")
        Me.tlpProgress.SetColumnSpan(Me.upbOverallProgress, 3)
        Me.upbOverallProgress.Name = "upbOverallProgress"
        Me.upbOverallProgress.StyleSetName = ""
        '
        'ugbProgress
        '
        Me.ugbProgress.Controls.Add(Me.tlpProgress)
        resources.ApplyResources(Me.ugbProgress, "ugbProgress")
        Me.ugbProgress.Name = "ugbProgress"
        Me.ugbProgress.StyleSetName = ""
        '
        'progressControl
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.ugbProgress)
        Me.Name = "progressControl"
        Me.tlpProgress.ResumeLayout(False)
        Me.tlpProgress.PerformLayout()
        CType(Me.ugSteps, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udsSteps, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ugbProgress, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ugbProgress.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents tlpProgress As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ulblHeader As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents upbOverallProgress As Infragistics.Win.UltraWinProgressBar.UltraProgressBar
    Friend WithEvents ulblInfo As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents udsSteps As Infragistics.Win.UltraWinDataSource.UltraDataSource
    Friend WithEvents ugSteps As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents ugbProgress As Infragistics.Win.Misc.UltraGroupBox
    Friend WithEvents ulblSubInfo As Infragistics.Win.Misc.UltraLabel
End Class
End Namespace
