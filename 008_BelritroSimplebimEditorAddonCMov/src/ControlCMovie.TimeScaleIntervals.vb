' Turns the control's current resolution into Infragistics schedule intervals and applies them to
' the time scale of utvMain. GetTimeScaleIntervalByResolution builds one interval with a localized
' label for a given resolution. RefreshAdditionalIntervals calls it once with State to get the
' primary interval. It then calls it again for each coarser interval it adds to the additional
' list. The primary interval is set before the additional list is cleared and refilled.
Namespace Belritro.Simplebim.Editor.Addon.CMovie
Partial Public Class ControlCMovie
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Creates a new interval object on every call, so each slot it is assigned to gets its own
    ''' instance. Sub-day resolutions become TimeInterval values with minute or hour units, while
    ''' Day and longer become DateInterval values. For example, Quarter becomes 3 months and
    ''' SemiAnnum becomes 6 months. Labels come from translation keys rather than literal text.
    ''' </summary>
    Private Function GetTimeScaleIntervalByResolution(ByVal eTimeScaleResolution As PlaybackState) As Infragistics.Win.UltraWinSchedule.DateTimeInterval
        Select Case eTimeScaleResolution
            Case PlaybackState.Week
                Dim dtiTimeScale1 As New Infragistics.Win.UltraWinSchedule.DateInterval(1, Infragistics.Win.UltraWinSchedule.DateIntervalUnits.Weeks)
                dtiTimeScale1.LabelText = Localization.KeyLookup.Translate(3000)
                Return dtiTimeScale1
            Case PlaybackState.Month
                Dim dtiTimeScale2 As New Infragistics.Win.UltraWinSchedule.DateInterval(1, Infragistics.Win.UltraWinSchedule.DateIntervalUnits.Months)
                dtiTimeScale2.LabelText = Localization.KeyLookup.Translate(3012)
                Return dtiTimeScale2
            Case PlaybackState.Quarter
                Dim dtiTimeScale3 As New Infragistics.Win.UltraWinSchedule.DateInterval(3, Infragistics.Win.UltraWinSchedule.DateIntervalUnits.Months)
                dtiTimeScale3.LabelText = Localization.KeyLookup.Translate(3026)
                Return dtiTimeScale3
            Case PlaybackState.SemiAnnum
                Dim dtiTimeScale4 As New Infragistics.Win.UltraWinSchedule.DateInterval(6, Infragistics.Win.UltraWinSchedule.DateIntervalUnits.Months)
                dtiTimeScale4.LabelText = Localization.KeyLookup.Translate(3044)
                Return dtiTimeScale4
            ' Annum is expressed as one year unit rather than as 12 months.
            Case PlaybackState.Annum
                Dim dtiTimeScale5 As New Infragistics.Win.UltraWinSchedule.DateInterval(1, Infragistics.Win.UltraWinSchedule.DateIntervalUnits.Years)
                dtiTimeScale5.LabelText = Localization.KeyLookup.Translate(3044)
                Return dtiTimeScale5
            ' The five sub-day resolutions all share one label key and differ only in count and
            ' unit, from 15 minutes up to 8 hours.
            Case PlaybackState.Minutes15
                Dim dtiTimeScale6 As New Infragistics.Win.UltraWinSchedule.TimeInterval(15, Infragistics.Win.UltraWinSchedule.TimeIntervalUnits.Minutes)
                dtiTimeScale6.LabelText = Localization.KeyLookup.Translate(2976)
                Return dtiTimeScale6
            Case PlaybackState.Minutes30
                Dim dtiTimeScale7 As New Infragistics.Win.UltraWinSchedule.TimeInterval(30, Infragistics.Win.UltraWinSchedule.TimeIntervalUnits.Minutes)
                dtiTimeScale7.LabelText = Localization.KeyLookup.Translate(2976)
                Return dtiTimeScale7
            Case PlaybackState.Hour
                Dim dtiTimeScale8 As New Infragistics.Win.UltraWinSchedule.TimeInterval(1, Infragistics.Win.UltraWinSchedule.TimeIntervalUnits.Hours)
                dtiTimeScale8.LabelText = Localization.KeyLookup.Translate(2976)
                Return dtiTimeScale8
            Case PlaybackState.Hours4
                Dim dtiTimeScale9 As New Infragistics.Win.UltraWinSchedule.TimeInterval(4, Infragistics.Win.UltraWinSchedule.TimeIntervalUnits.Hours)
                dtiTimeScale9.LabelText = Localization.KeyLookup.Translate(2976)
                Return dtiTimeScale9
            Case PlaybackState.Hours8
                Dim dtiTimeScale10 As New Infragistics.Win.UltraWinSchedule.TimeInterval(8, Infragistics.Win.UltraWinSchedule.TimeIntervalUnits.Hours)
                dtiTimeScale10.LabelText = Localization.KeyLookup.Translate(2976)
                Return dtiTimeScale10
            Case PlaybackState.Day
                Dim dtiTimeScale11 As New Infragistics.Win.UltraWinSchedule.DateInterval(1, Infragistics.Win.UltraWinSchedule.DateIntervalUnits.Days)
                dtiTimeScale11.LabelText = Localization.KeyLookup.Translate(2988)
                Return dtiTimeScale11
            ' Any value not matched above falls back to a one-day interval with the same label as
            ' Day.
            Case Else
                Dim dtiTimeScale12 As New Infragistics.Win.UltraWinSchedule.DateInterval(1, Infragistics.Win.UltraWinSchedule.DateIntervalUnits.Days)
                dtiTimeScale12.LabelText = Localization.KeyLookup.Translate(2988)
                Return dtiTimeScale12
        End Select
    End Function

    ''' <summary>
    ''' Rebuilds the time scale from the current State. For example, State = Week gives a one-week
    ''' primary interval with month and year as additional intervals.
    ''' </summary>
    Private Sub RefreshAdditionalIntervals()
        utvMain.PrimaryInterval = GetTimeScaleIntervalByResolution(State)
        ' Clearing here means the additional list holds only what this call adds, so repeated
        ' refreshes never pile up duplicate intervals.
        utvMain.AdditionalIntervals.Clear()

        Select Case State
            ' Every sub-day resolution gets a single day interval as its coarser context.
            Case PlaybackState.Minutes15,
                 PlaybackState.Minutes30,
                 PlaybackState.Hour,
                 PlaybackState.Hours4,
                 PlaybackState.Hours8
                utvMain.AdditionalIntervals.Add(GetTimeScaleIntervalByResolution(PlaybackState.Day))
            Case PlaybackState.Day
                utvMain.AdditionalIntervals.Add(GetTimeScaleIntervalByResolution(PlaybackState.Week))
            ' Week is the only resolution with two additional intervals, and they are added month
            ' first, then year.
            Case PlaybackState.Week
                utvMain.AdditionalIntervals.Add(GetTimeScaleIntervalByResolution(PlaybackState.Month))
                utvMain.AdditionalIntervals.Add(GetTimeScaleIntervalByResolution(PlaybackState.Annum))
            Case PlaybackState.Month
                utvMain.AdditionalIntervals.Add(GetTimeScaleIntervalByResolution(PlaybackState.Annum))
            Case PlaybackState.Quarter
                utvMain.AdditionalIntervals.Add(GetTimeScaleIntervalByResolution(PlaybackState.Annum))
            ' The two coarsest resolutions add nothing, so the list stays empty after the clear.
            ' Any other State value not listed also ends with an empty list.
            Case PlaybackState.SemiAnnum,
                 PlaybackState.Annum
        End Select
    End Sub

End Class
End Namespace
