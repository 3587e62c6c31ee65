Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinStatusBar

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase
    Inherits System.Windows.Forms.UserControl
    Implements IWithRibbonTab, IWithModuleConfiguration

#Region "Member Variables"

    ''' <summary>
    ''' When True, the ParentChanged handler clears it first, then restores
    ''' m_parentToolTipDisplayStyle to the parent status bar and hides its message box, so that
    ''' restore happens only once.
    ''' </summary>
    Private m_parentHasStatusBar As Boolean
    Private m_parentToolTipDisplayStyle As ToolTipDisplayStyle

#End Region

#Region "Eventhandlers"


#End Region

    ''' <summary>
    ''' The control must sit on a Shell form, or the cast fails.
    ''' </summary>
    Protected Sub showStatusbarButtons()
        ' Each line repeats the ParentForm cast, and the Next panel ends both shown and enabled.
        CType(Me.ParentForm, Shell).StatusBar.Panels("ButtonNextPalette3DBase").Visible = True
        CType(Me.ParentForm, Shell).StatusBar.Panels("ButtonNextPalette3DBase").Enabled = True
        CType(Me.ParentForm, Shell).StatusBar.Panels("ButtonCancel").Visible = True
        ' Cancel is shown but starts disabled; enablePreviousButton turns it on.
        CType(Me.ParentForm, Shell).StatusBar.Panels("ButtonCancel").Enabled = False
    End Sub

    ''' <summary>
    ''' Both panels end hidden and disabled. enableNextButton and enablePreviousButton change only
    ''' Enabled, so after this call they cannot make either panel visible again.
    ''' </summary>
    Protected Sub hideStatusbarButtons()
        CType(Me.ParentForm, Shell).StatusBar.Panels("ButtonNextPalette3DBase").Visible = False
        CType(Me.ParentForm, Shell).StatusBar.Panels("ButtonNextPalette3DBase").Enabled = False
        CType(Me.ParentForm, Shell).StatusBar.Panels("ButtonCancel").Visible = False
        CType(Me.ParentForm, Shell).StatusBar.Panels("ButtonCancel").Enabled = False
    End Sub


End Class
End Namespace
