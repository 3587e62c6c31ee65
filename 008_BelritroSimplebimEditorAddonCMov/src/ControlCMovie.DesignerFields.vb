Namespace Belritro.Simplebim.Editor.Addon.CMovie
Partial Class ControlCMovie
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Friend WithEvents lets Handles clauses elsewhere in the partial class bind to these
    ''' controls, and assigning a new instance to a field moves those handlers from the old control
    ''' to the new one.
    ''' </summary>
    Friend WithEvents MainTableLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TimelineView As Infragistics.Win.UltraWinSchedule.UltraTimelineView
    ''' <summary>
    ''' In the Infragistics schedule controls, UltraCalendarInfo holds schedule data such as owners
    ''' and appointments, while UltraCalendarLook holds appearance settings that views like the
    ''' timeline can share.
    ''' </summary>
    Friend WithEvents CalendarInfo As Infragistics.Win.UltraWinSchedule.UltraCalendarInfo
    Friend WithEvents CalendarLook As Infragistics.Win.UltraWinSchedule.UltraCalendarLook
    Friend WithEvents utbTimeline As Infragistics.Win.UltraWinEditors.UltraTrackBar
    Friend WithEvents TaskItemGrid As Infragistics.Win.UltraWinGrid.UltraGrid
    ''' <summary>
    ''' Both utbTimeline and ZoomTrackBar are UltraTrackBar, so a handler shared between them must
    ''' check the sender.
    ''' </summary>
    Friend WithEvents ZoomTrackBar As Infragistics.Win.UltraWinEditors.UltraTrackBar
    Friend WithEvents TimelineDateEditor As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Friend WithEvents MainSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents PlayButton As Infragistics.Win.Misc.UltraButton
    Friend WithEvents RenderButton As Infragistics.Win.Misc.UltraButton
    Friend WithEvents HideObjectsCheckEditor As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents RenderTimeEditor As Infragistics.Win.UltraWinEditors.UltraNumericEditor
    Friend WithEvents IntervalLabel As Infragistics.Win.Misc.UltraLabel
    ''' <summary>
    ''' Each menu item is its own WithEvents field, so each can carry a separate Click handler.
    ''' </summary>
    Friend WithEvents TimelineContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ClearMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TaskPropertyMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SwimlanePropertyMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ShowStartMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
End Namespace
