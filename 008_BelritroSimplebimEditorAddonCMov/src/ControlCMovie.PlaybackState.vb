' Missing from the first commit: the zoom level of the timeline, the value of the zoom slider
' (0 to 10). ControlCMovie.TimelineEvents.vb names the levels by how far the slider pages the view, ControlCMovie.TimeScaleIntervals.vb
' by the width of one column; both name the same eleven values.
Namespace Belritro.Simplebim.Editor.Addon.CMovie
Partial Public Class ControlCMovie

    Public Enum PlaybackState
        Minutes15 = 0
        Minutes30 = 1
        Hour = 2
        Hours4 = 3
        Hours8 = 4
        Day = 5
        Week = 6
        Month = 7
        Quarter = 8
        SemiAnnum = 9
        Annum = 10

        Min_10s_1x = Minutes15
        Min_1 = Minutes30
        Min_2 = Hour
        Min_5 = Hours4
        Min_15 = Hours8
        Min_30 = Day
        Hour_1 = Week
        Hour_4 = Month
        Hour_8 = Quarter
        Day_1 = SemiAnnum
        Week_1 = Annum

        ' No movie mode saved: the level the zoom slider starts on (ConfigureTimelineControls).
        Stopped = Week
    End Enum

End Class
End Namespace
