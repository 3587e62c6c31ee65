Namespace Geometry3D
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LandingZone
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
        components = New System.ComponentModel.Container()
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LandingZone))
        Dim UltraToolTipInfo1 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraToolTipInfo2 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraToolTipInfo3 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraToolTipInfo4 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraToolTipInfo5 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraToolTipInfo6 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Me._select = New Infragistics.Win.Misc.UltraButton()
        Me._isolate = New Infragistics.Win.Misc.UltraButton()
        Me._selectPlus = New Infragistics.Win.Misc.UltraButton()
        Me._selectMinus = New Infragistics.Win.Misc.UltraButton()
        Me._isolatePlus = New Infragistics.Win.Misc.UltraButton()
        Me._isolateMinus = New Infragistics.Win.Misc.UltraButton()
        Me.uttmDrpzone = New Infragistics.Win.UltraWinToolTip.UltraToolTipManager(Me.components)
        Me.SuspendLayout()
        '
        '_select
        '
        Me._select.AllowDrop = True
        Appearance1.Image = My.Resources.Theme.Player.duplicate
        Appearance1.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance1.ImageVAlign = Infragistics.Win.VAlign.Top
        Me._select.Appearance = Appearance1
        Me._select.ImageSize = New System.Drawing.Size(32, 32)
        resources.ApplyResources(Me._select, "_select")
        Me._select.Name = "_select"
        Me._select.StyleSetName = "main"
        Me._select.Tag = ""
        resources.ApplyResources(UltraToolTipInfo1, "UltraToolTipInfo1")
        Me.uttmDrpzone.SetUltraToolTip(Me._select, UltraToolTipInfo1)
        Me._select.UseHotTracking = Infragistics.Win.DefaultableBoolean.[True]
        '
        '_isolate
        '
        Me._isolate.AllowDrop = True
        Appearance2.BackColorAlpha = Infragistics.Win.Alpha.Transparent
        Appearance2.Image = My.Resources.Theme.Player.isolate
        Appearance2.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance2.ImageVAlign = Infragistics.Win.VAlign.Top
        Me._isolate.Appearance = Appearance2
        Me._isolate.ImageSize = New System.Drawing.Size(32, 32)
        resources.ApplyResources(Me._isolate, "_isolate")
        Me._isolate.Name = "_isolate"
        Me._isolate.StyleSetName = "main"
        Me._isolate.Tag = ""
        resources.ApplyResources(UltraToolTipInfo2, "UltraToolTipInfo2")
        Me.uttmDrpzone.SetUltraToolTip(Me._isolate, UltraToolTipInfo2)
        Me._isolate.UseHotTracking = Infragistics.Win.DefaultableBoolean.[True]
        '
        '_selectPlus
        '
        Me._selectPlus.AllowDrop = True
        Appearance3.BackColorAlpha = Infragistics.Win.Alpha.Transparent
        Appearance3.Image = My.Resources.Theme.Player.plus
        Appearance3.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance3.ImageVAlign = Infragistics.Win.VAlign.Middle
        Me._selectPlus.Appearance = Appearance3
        Me._selectPlus.ImageSize = New System.Drawing.Size(24, 24)
        resources.ApplyResources(Me._selectPlus, "_selectPlus")
        Me._selectPlus.Name = "_selectPlus"
        Me._selectPlus.StyleSetName = "main"
        Me._selectPlus.Tag = ""
        resources.ApplyResources(UltraToolTipInfo3, "UltraToolTipInfo3")
        Me.uttmDrpzone.SetUltraToolTip(Me._selectPlus, UltraToolTipInfo3)
        Me._selectPlus.UseHotTracking = Infragistics.Win.DefaultableBoolean.[True]
        '
        '_selectMinus
        '
        Me._selectMinus.AllowDrop = True
        Appearance4.BackColorAlpha = Infragistics.Win.Alpha.Transparent
        Appearance4.Image = My.Resources.Theme.Player.minus
        Appearance4.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance4.ImageVAlign = Infragistics.Win.VAlign.Middle
        Me._selectMinus.Appearance = Appearance4
        Me._selectMinus.ImageSize = New System.Drawing.Size(24, 24)
        resources.ApplyResources(Me._selectMinus, "_selectMinus")
        Me._selectMinus.Name = "_selectMinus"
        Me._selectMinus.StyleSetName = "main"
        Me._selectMinus.Tag = ""
        resources.ApplyResources(UltraToolTipInfo4, "UltraToolTipInfo4")
        Me.uttmDrpzone.SetUltraToolTip(Me._selectMinus, UltraToolTipInfo4)
        Me._selectMinus.UseHotTracking = Infragistics.Win.DefaultableBoolean.[True]
        '
        '_isolatePlus
        '
        Me._isolatePlus.AllowDrop = True
        Appearance5.BackColorAlpha = Infragistics.Win.Alpha.Transparent
        Appearance5.Image = My.Resources.Theme.Player.isolatePlus
        Appearance5.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance5.ImageVAlign = Infragistics.Win.VAlign.Middle
        Me._isolatePlus.Appearance = Appearance5
        Me._isolatePlus.ImageSize = New System.Drawing.Size(24, 24)
        resources.ApplyResources(Me._isolatePlus, "_isolatePlus")
        Me._isolatePlus.Name = "_isolatePlus"
        Me._isolatePlus.StyleSetName = "main"
        Me._isolatePlus.Tag = ""
        resources.ApplyResources(UltraToolTipInfo5, "UltraToolTipInfo5")
        Me.uttmDrpzone.SetUltraToolTip(Me._isolatePlus, UltraToolTipInfo5)
        Me._isolatePlus.UseHotTracking = Infragistics.Win.DefaultableBoolean.[True]
        '
        '_isolateMinus
        '
        Me._isolateMinus.AllowDrop = True
        Appearance6.BackColorAlpha = Infragistics.Win.Alpha.Transparent
        Appearance6.Image = My.Resources.Theme.Player.isolateMinus
        Appearance6.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance6.ImageVAlign = Infragistics.Win.VAlign.Middle
        Me._isolateMinus.Appearance = Appearance6
        Me._isolateMinus.ImageSize = New System.Drawing.Size(24, 24)
        resources.ApplyResources(Me._isolateMinus, "_isolateMinus")
        Me._isolateMinus.Name = "_isolateMinus"
        Me._isolateMinus.StyleSetName = "main"
        Me._isolateMinus.Tag = ""
        resources.ApplyResources(UltraToolTipInfo6, "UltraToolTipInfo6")
        Me.uttmDrpzone.SetUltraToolTip(Me._isolateMinus, UltraToolTipInfo6)
        Me._isolateMinus.UseHotTracking = Infragistics.Win.DefaultableBoolean.[True]
        '
        'uttmDrpzone
        '
        Me.uttmDrpzone.ContainingControl = Me
        Me.uttmDrpzone.StyleSetName = "main"
        '
        'LandingZone
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me._select)
        Me.Controls.Add(Me._selectMinus)
        Me.Controls.Add(Me._isolatePlus)
        Me.Controls.Add(Me._selectPlus)
        Me.Controls.Add(Me._isolateMinus)
        Me.Controls.Add(Me._isolate)
        Me.Name = "LandingZone"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents _select As Infragistics.Win.Misc.UltraButton
    Friend WithEvents _isolate As Infragistics.Win.Misc.UltraButton
    Friend WithEvents _selectPlus As Infragistics.Win.Misc.UltraButton
    Friend WithEvents _selectMinus As Infragistics.Win.Misc.UltraButton
    Friend WithEvents _isolatePlus As Infragistics.Win.Misc.UltraButton
    Friend WithEvents _isolateMinus As Infragistics.Win.Misc.UltraButton
    Friend WithEvents uttmDrpzone As Infragistics.Win.UltraWinToolTip.UltraToolTipManager

End Class
End Namespace
