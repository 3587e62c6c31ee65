Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinStatusBar

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase
    Inherits System.Windows.Forms.UserControl
    Implements IWithRibbonTab, IWithModuleConfiguration

#Region "Member Variables"

    Private m_parentHasStatusBar As Boolean
    Private m_parentToolTipDisplayStyle As ToolTipDisplayStyle

#End Region

#Region "Eventhandlers"
    ''' <summary>
    ''' Runs only while a saved tooltip style is pending; clearing the flag first means later parent
    ''' changes leave the status bar alone.
    ''' </summary>
    Private Sub PaletteCntrlBase_ParentChanged(sender As Object, e As EventArgs)
        If m_parentHasStatusBar Then
            m_parentHasStatusBar = False
            getParentStatusbar().ToolTipDisplayStyle = m_parentToolTipDisplayStyle
            setParentMessageboxVisibility(False)
        End If
    End Sub

    Private Sub ultraStatusBar_PanelClick(sender As Object, e As PanelClickEventArgs)
        ' Clicks on disabled panels are ignored, so a disabled separator never flips the setting.
        If Not e.Panel.Enabled Then Return

        If e.Panel.Key = "SimplebimSeparator" Then
            ConfigurationObject.ShowMessageboxOnButtonClick = Not ConfigurationObject.ShowMessageboxOnButtonClick
        End If

    End Sub

#End Region

    ''' <summary>
    ''' The control must sit on a Shell form, or the cast fails.
    ''' </summary>
    Protected Sub showStatusbarButtons()
        CType(Me.ParentForm, Shell).StatusBar.Panels("ButtonNextPalette3DBase").Visible = True
        CType(Me.ParentForm, Shell).StatusBar.Panels("ButtonNextPalette3DBase").Enabled = True
        CType(Me.ParentForm, Shell).StatusBar.Panels("ButtonCancel").Visible = True
        ' Cancel is shown but starts disabled; enablePreviousButton turns it on.
        CType(Me.ParentForm, Shell).StatusBar.Panels("ButtonCancel").Enabled = False
    End Sub

    Protected Sub hideStatusbarButtons()
        CType(Me.ParentForm, Shell).StatusBar.Panels("ButtonNextPalette3DBase").Visible = False
        CType(Me.ParentForm, Shell).StatusBar.Panels("ButtonNextPalette3DBase").Enabled = False
        CType(Me.ParentForm, Shell).StatusBar.Panels("ButtonCancel").Visible = False
        CType(Me.ParentForm, Shell).StatusBar.Panels("ButtonCancel").Enabled = False
    End Sub

    Protected Sub enableNextButton(ByVal enabled As Boolean)
        CType(Me.ParentForm, Shell).StatusBar.Panels("ButtonNextPalette3DBase").Enabled = enabled
    End Sub

    ''' <summary>
    ''' The previous action uses the panel keyed ButtonCancel.
    ''' </summary>
    Protected Sub enablePreviousButton(ByVal enabled As Boolean)
        CType(Me.ParentForm, Shell).StatusBar.Panels("ButtonCancel").Enabled = enabled
    End Sub
End Class
End Namespace
