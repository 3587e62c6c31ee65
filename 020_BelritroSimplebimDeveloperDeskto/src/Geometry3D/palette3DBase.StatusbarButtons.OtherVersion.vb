' Keeps the palette's status-bar state in step. On a parent change it restores the parent status
' bar's tooltip style and hides its message box, but only once. A click on one panel flips a
' message-box setting, and two methods enable the next and previous panels on the parent Shell.
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinStatusBar

' Members of palette3DBase.StatusbarButtons from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

    Private Sub PaletteCntrlBase_ParentChanged(sender As Object, e As EventArgs)
        ' The flag is cleared first, so later parent changes do nothing until it is set again.
        If m_parentHasStatusBar Then
            m_parentHasStatusBar = False
            getParentStatusbar().ToolTipDisplayStyle = m_parentToolTipDisplayStyle
            setParentMessageboxVisibility(False)
        End If
    End Sub

    Private Sub ultraStatusBar_PanelClick(sender As Object, e As PanelClickEventArgs)
        ' Clicks on disabled panels are ignored.
        If Not e.Panel.Enabled Then Return

        If e.Panel.Key = "SimplebimSeparator" Then
            ConfigurationObject.ShowMessageboxOnButtonClick = Not ConfigurationObject.ShowMessageboxOnButtonClick
        End If

    End Sub

    Protected Sub enableNextButton(ByVal enabled As Boolean)
        ' ParentForm must be a Shell whose status bar has this panel key; the previous button
        ' below uses the panel keyed ButtonCancel.
        CType(Me.ParentForm, Shell).StatusBar.Panels("ButtonNextPalette3DBase").Enabled = enabled
    End Sub

    Protected Sub enablePreviousButton(ByVal enabled As Boolean)
        CType(Me.ParentForm, Shell).StatusBar.Panels("ButtonCancel").Enabled = enabled
    End Sub

End Class
End Namespace
