Namespace Geometry3D
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ContextMenu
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
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ContextMenu))
        Dim ToolTipInfo1 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Select all", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ToolTipInfo2 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Rewind", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ToolTipInfo3 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Forward", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ToolTipInfo4 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Fit view", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ToolTipInfo5 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Hide selected", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim Appearance8 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ToolTipInfo6 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Isolate selected", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim Appearance9 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ToolTipInfo7 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Show all", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim Appearance10 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ToolTipInfo8 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Zoom to selected object", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Me._selectAll = New Infragistics.Win.Misc.UltraButton()
        Me._closeContextMenu = New Infragistics.Win.Misc.UltraButton()
        Me._infoText = New Infragistics.Win.Misc.UltraLabel()
        Me._rewindButton = New Infragistics.Win.Misc.UltraButton()
        Me._forwardButton = New Infragistics.Win.Misc.UltraButton()
        Me._fitAll = New Infragistics.Win.Misc.UltraButton()
        Me._hideSelected = New Infragistics.Win.Misc.UltraButton()
        Me._isolateSelected = New Infragistics.Win.Misc.UltraButton()
        Me._showAll = New Infragistics.Win.Misc.UltraButton()
        Me.uttmContextMenu = New Infragistics.Win.UltraWinToolTip.UltraToolTipManager(Me.components)
        Me._expand = New Infragistics.Win.Misc.UltraButton()
        Me.SuspendLayout()
        '
        '_selectAll
        '
        Appearance1.Image = Global.Belritro.Simplebim.Developer.Desktop.My.Resources.images.CubeLeft
        Appearance1.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance1.ImageVAlign = Infragistics.Win.VAlign.Middle
        Me._selectAll.Appearance = Appearance1
        Me._selectAll.ImageSize = New System.Drawing.Size(24, 24)
        resources.ApplyResources(Me._selectAll, "_selectAll")
        Me._selectAll.Name = "_selectAll"
        Me._selectAll.StyleSetName = "WindowsVista"
        Me._selectAll.Tag = "XMFZFZFZFZ"
        resources.ApplyResources(ToolTipInfo1, "ToolTipInfo1")
        Me.uttmContextMenu.SetUltraToolTip(Me._selectAll, ToolTipInfo1)
        Me._selectAll.UseHotTracking = Infragistics.Win.DefaultableBoolean.[True]
        '
        '_closeContextMenu
        '
        Appearance2.Image = Global.Belritro.Simplebim.Developer.Desktop.My.Resources.images.Close
        Appearance2.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance2.ImageVAlign = Infragistics.Win.VAlign.Middle
        Me._closeContextMenu.Appearance = Appearance2
        resources.ApplyResources(Me._closeContextMenu, "_closeContextMenu")
        Me._closeContextMenu.Name = "_closeContextMenu"
        Me._closeContextMenu.StyleSetName = "WindowsVista"
        Me._closeContextMenu.UseHotTracking = Infragistics.Win.DefaultableBoolean.[True]
        '
        '_infoText
        '
        resources.ApplyResources(Appearance3, "Appearance3")
        Me._infoText.Appearance = Appearance3
        resources.ApplyResources(Me._infoText, "_infoText")
        Me._infoText.Name = "_infoText"
        Me._infoText.StyleSetName = "WindowsVista"
        '
        '_rewindButton
        '
        Appearance4.Image = Global.Belritro.Simplebim.Developer.Desktop.My.Resources.images.Rewind
        Appearance4.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance4.ImageVAlign = Infragistics.Win.VAlign.Middle
        Me._rewindButton.Appearance = Appearance4
        Me._rewindButton.ImageSize = New System.Drawing.Size(24, 24)
        resources.ApplyResources(Me._rewindButton, "_rewindButton")
        Me._rewindButton.Name = "_rewindButton"
        Me._rewindButton.StyleSetName = "WindowsVista"
        Me._rewindButton.Tag = "XMFZFZFZFZ"
        resources.ApplyResources(ToolTipInfo2, "ToolTipInfo2")
        Me.uttmContextMenu.SetUltraToolTip(Me._rewindButton, ToolTipInfo2)
        Me._rewindButton.UseHotTracking = Infragistics.Win.DefaultableBoolean.[True]
        '
        '_forwardButton
        '
        Appearance5.Image = Global.Belritro.Simplebim.Developer.Desktop.My.Resources.images.Forward
        Appearance5.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance5.ImageVAlign = Infragistics.Win.VAlign.Middle
        Me._forwardButton.Appearance = Appearance5
        Me._forwardButton.ImageSize = New System.Drawing.Size(24, 24)
        resources.ApplyResources(Me._forwardButton, "_forwardButton")
        Me._forwardButton.Name = "_forwardButton"
        Me._forwardButton.StyleSetName = "WindowsVista"
        Me._forwardButton.Tag = "XMFZFZFZFZ"
        resources.ApplyResources(ToolTipInfo3, "ToolTipInfo3")
        Me.uttmContextMenu.SetUltraToolTip(Me._forwardButton, ToolTipInfo3)
        Me._forwardButton.UseHotTracking = Infragistics.Win.DefaultableBoolean.[True]
        '
        '_fitAll
        '
        Appearance6.Image = Global.Belritro.Simplebim.Developer.Desktop.My.Resources.images.FitAll
        Appearance6.ImageHAlign = Infragistics.Win.HAlign.Center
        resources.ApplyResources(Appearance6, "Appearance6")
        Me._fitAll.Appearance = Appearance6
        Me._fitAll.ImageSize = New System.Drawing.Size(24, 24)
        resources.ApplyResources(Me._fitAll, "_fitAll")
        Me._fitAll.Name = "_fitAll"
        Me._fitAll.StyleSetName = "WindowsVista"
        Me._fitAll.Tag = "XMFZFZFZFZ"
        resources.ApplyResources(ToolTipInfo4, "ToolTipInfo4")
        Me.uttmContextMenu.SetUltraToolTip(Me._fitAll, ToolTipInfo4)
        Me._fitAll.UseHotTracking = Infragistics.Win.DefaultableBoolean.[True]
        '
        '_hideSelected
        '
        Appearance7.Image = Global.Belritro.Simplebim.Developer.Desktop.My.Resources.images.HideSelected
        Appearance7.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance7.ImageVAlign = Infragistics.Win.VAlign.Top
        resources.ApplyResources(Appearance7, "Appearance7")
        Me._hideSelected.Appearance = Appearance7
        Me._hideSelected.ImageSize = New System.Drawing.Size(32, 32)
        resources.ApplyResources(Me._hideSelected, "_hideSelected")
        Me._hideSelected.Name = "_hideSelected"
        Me._hideSelected.StyleSetName = "WindowsVista"
        Me._hideSelected.Tag = "XMFZFZFZFZ"
        resources.ApplyResources(ToolTipInfo5, "ToolTipInfo5")
        Me.uttmContextMenu.SetUltraToolTip(Me._hideSelected, ToolTipInfo5)
        Me._hideSelected.UseHotTracking = Infragistics.Win.DefaultableBoolean.[True]
        '
        '_isolateSelected
        '
        Appearance8.Image = Global.Belritro.Simplebim.Developer.Desktop.My.Resources.images.IsolateSelected
        Appearance8.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance8.ImageVAlign = Infragistics.Win.VAlign.Top
        resources.ApplyResources(Appearance8, "Appearance8")
        Me._isolateSelected.Appearance = Appearance8
        Me._isolateSelected.ImageSize = New System.Drawing.Size(32, 32)
        resources.ApplyResources(Me._isolateSelected, "_isolateSelected")
        Me._isolateSelected.Name = "_isolateSelected"
        Me._isolateSelected.StyleSetName = "WindowsVista"
        Me._isolateSelected.Tag = "XMFZFZFZFZ"
        resources.ApplyResources(ToolTipInfo6, "ToolTipInfo6")
        Me.uttmContextMenu.SetUltraToolTip(Me._isolateSelected, ToolTipInfo6)
        Me._isolateSelected.UseHotTracking = Infragistics.Win.DefaultableBoolean.[True]
        '
        '_showAll
        '
        Appearance9.Image = Global.Belritro.Simplebim.Developer.Desktop.My.Resources.images.ShowAll
        Appearance9.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance9.ImageVAlign = Infragistics.Win.VAlign.Middle
        Me._showAll.Appearance = Appearance9
        Me._showAll.ImageSize = New System.Drawing.Size(24, 24)
        resources.ApplyResources(Me._showAll, "_showAll")
        Me._showAll.Name = "_showAll"
        Me._showAll.StyleSetName = "WindowsVista"
        Me._showAll.Tag = "XMFZFZFZFZ"
        resources.ApplyResources(ToolTipInfo7, "ToolTipInfo7")
        Me.uttmContextMenu.SetUltraToolTip(Me._showAll, ToolTipInfo7)
        Me._showAll.UseHotTracking = Infragistics.Win.DefaultableBoolean.[True]
        '
        'uttmContextMenu
        '
        Me.uttmContextMenu.ContainingControl = Me
        Me.uttmContextMenu.StyleSetName = "WindowsVista"
        '
        '_expand
        '
        Appearance10.Image = Global.Belritro.Simplebim.Developer.Desktop.My.Resources.images.ZoomSelected
        Appearance10.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance10.ImageVAlign = Infragistics.Win.VAlign.Middle
        Me._expand.Appearance = Appearance10
        Me._expand.ImageSize = New System.Drawing.Size(24, 24)
        resources.ApplyResources(Me._expand, "_expand")
        Me._expand.Name = "_expand"
        Me._expand.StyleSetName = "WindowsVista"
        Me._expand.Tag = "XMFZFZFZFZ"
        resources.ApplyResources(ToolTipInfo8, "ToolTipInfo8")
        Me.uttmContextMenu.SetUltraToolTip(Me._expand, ToolTipInfo8)
        Me._expand.UseHotTracking = Infragistics.Win.DefaultableBoolean.[True]
        '
        'ContextMenu
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me._expand)
        Me.Controls.Add(Me._infoText)
        Me.Controls.Add(Me._closeContextMenu)
        Me.Controls.Add(Me._selectAll)
        Me.Controls.Add(Me._rewindButton)
        Me.Controls.Add(Me._showAll)
        Me.Controls.Add(Me._forwardButton)
        Me.Controls.Add(Me._fitAll)
        Me.Controls.Add(Me._isolateSelected)
        Me.Controls.Add(Me._hideSelected)
        Me.Name = "ContextMenu"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents _selectAll As Infragistics.Win.Misc.UltraButton
    Friend WithEvents _closeContextMenu As Infragistics.Win.Misc.UltraButton
    Friend WithEvents _infoText As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents _rewindButton As Infragistics.Win.Misc.UltraButton
    Friend WithEvents _forwardButton As Infragistics.Win.Misc.UltraButton
    Friend WithEvents _fitAll As Infragistics.Win.Misc.UltraButton
    Friend WithEvents _hideSelected As Infragistics.Win.Misc.UltraButton
    Friend WithEvents _isolateSelected As Infragistics.Win.Misc.UltraButton
    Friend WithEvents _showAll As Infragistics.Win.Misc.UltraButton
    Friend WithEvents uttmContextMenu As Infragistics.Win.UltraWinToolTip.UltraToolTipManager
    Friend WithEvents _expand As Infragistics.Win.Misc.UltraButton

End Class
End Namespace
