' Missing from the first commit: the controls ControlCMovie.designer.vb creates and the code handles
' without declaring them, and the accessors it reaches the calendar through.
Imports Infragistics.Win.UltraWinSchedule

Namespace Belritro.Simplebim.Editor.Addon.CMovie
Partial Public Class ControlCMovie

    ''' <summary>
    ''' WithEvents lets the Handles clauses in the other partial files of ControlCMovie attach to
    ''' these controls. Assigning another instance to one of these fields moves those handlers to
    ''' the new control, and Nothing detaches them.
    ''' </summary>
    Friend WithEvents tlpMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents udteTimeline As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Friend WithEvents utvMain As Infragistics.Win.UltraWinSchedule.UltraTimelineView
    Friend WithEvents cmsTimeline As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmiTaskProperty As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiSwimlaneProperty As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiClear As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmiShowStart As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents uneRenderTime As Infragistics.Win.UltraWinEditors.UltraNumericEditor
    Friend WithEvents uceHideObjects As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents UltraTrackBarZoom As Infragistics.Win.UltraWinEditors.UltraTrackBar
    Friend WithEvents ulblInterval As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ucmdPlay As Infragistics.Win.Misc.UltraButton
    Friend WithEvents ucmdRender As Infragistics.Win.Misc.UltraButton
    Friend WithEvents UltraGridTaskItemEditor As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer

    ''' <summary>
    ''' These accessors only read or write the CalendarInfo and CalendarLook members as they are, so
    ''' going through them behaves the same as using the members directly.
    ''' </summary>
    Private Function GetCalendarInfo() As UltraCalendarInfo
        Return CalendarInfo
    End Function

    Private Sub SetCalendarInfo(value As UltraCalendarInfo)
        CalendarInfo = value
    End Sub

    Private Function GetCalendarLook() As UltraCalendarLook
        Return CalendarLook
    End Function

    Private Sub SetCalendarLook(value As UltraCalendarLook)
        CalendarLook = value
    End Sub

    ''' <summary>
    ''' The control's hidden texts. They stay hidden: each number gives the stand-in text of
    ''' Localization.KeyLookup.
    ''' </summary>
    Private Shared Function GetLocalizedText(id As Integer) As String
        ' PlayMovie uses the result as the folder dialog's description. WriteImage uses it as a
        ' metadata key and as the file-name format with folder and frame arguments, so a changed
        ' text changes those outputs.
        Return Localization.KeyLookup.GetString(id)
    End Function

End Class
End Namespace
