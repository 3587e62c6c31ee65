' Relabels timeline column headers after the schedule control builds them. Weekly headers show the
' week-of-year number, three-month headers show one of four localized strings chosen by month
' range, and six-month headers show one of two localized strings followed by the year. The control
' calls BeforeCreateChildElements and then AfterCreateChildElements for each element. The first
' call leaves creation to the control, so the default text element exists for the second call to
' overwrite. Headers with any other interval keep their default text.
Imports System.Globalization
Imports Infragistics.Win.UltraWinSchedule

Namespace Belritro.Simplebim.Editor.Addon.CMovie
    Public Class TimelineViewCreationFilter
        Implements Infragistics.Win.IUIElementCreationFilter


        ''' <summary>
        ''' Changes the first TextUIElement under a header; if there is none, or the interval is not
        ''' a DateInterval of exactly 1 week, 3 months or 6 months, the header stays as created.
        ''' </summary>
        Public Sub AfterCreateChildElements(ByVal parent As Infragistics.Win.UIElement) _
            Implements Infragistics.Win.IUIElementCreationFilter.AfterCreateChildElements

            If TypeOf parent Is TimelineView.ColumnHeaderUIElement Then

                Dim columnHeaderUIElement As TimelineView.ColumnHeaderUIElement = DirectCast(parent, TimelineView.ColumnHeaderUIElement)

                Dim textElement As Infragistics.Win.TextUIElement = TryCast(parent.GetDescendant(GetType(Infragistics.Win.TextUIElement)), Infragistics.Win.TextUIElement)

                If textElement IsNot Nothing Then

                    If TypeOf columnHeaderUIElement.DateTimeInterval Is DateInterval _
                        AndAlso CType(columnHeaderUIElement.DateTimeInterval, DateInterval).IntervalUnits = DateIntervalUnits.Week _
                        AndAlso CType(columnHeaderUIElement.DateTimeInterval, DateInterval).Interval = 1 Then
                        Dim currentInfo As CultureInfo = CultureInfo.CurrentCulture
                        ' Takes the week number from the current culture's calendar and first day
                        ' of week; CalendarWeekRule.FirstDay makes the week containing January 1
                        ' week 1 even when it is partial, so numbering follows the user's regional
                        ' settings.
                        Dim weekOfTheYear As Integer = currentInfo.Calendar.GetWeekOfYear(columnHeaderUIElement.DateTimeRange.StartDateTime, CalendarWeekRule.FirstDay, currentInfo.DateTimeFormat.FirstDayOfWeek)
                        textElement.Text = weekOfTheYear.ToString
                    ElseIf TypeOf columnHeaderUIElement.DateTimeInterval Is DateInterval _
                         AndAlso CType(columnHeaderUIElement.DateTimeInterval, DateInterval).IntervalUnits = DateIntervalUnits.Month _
                         AndAlso CType(columnHeaderUIElement.DateTimeInterval, DateInterval).Interval = 3 Then
                        Dim startDate As DateTime = columnHeaderUIElement.DateTimeRange.StartDateTime
                        ' Months 1–3, 4–6, 7–9 and 10–12 each get their own string; for example, a
                        ' header starting in month 5 fails this test and passes the next one.
                        If startDate.Month < 4 Then
                            textElement.Text = Language.GetString(3442)
                        ElseIf startDate.Month < 7 Then
                            textElement.Text = Language.GetString(3450)
                        ElseIf startDate.Month < 10 Then
                            textElement.Text = Language.GetString(3458)
                        Else
                            textElement.Text = Language.GetString(3466)
                        End If

                    ElseIf TypeOf columnHeaderUIElement.DateTimeInterval Is DateInterval _
                        AndAlso CType(columnHeaderUIElement.DateTimeInterval, DateInterval).IntervalUnits = DateIntervalUnits.Month _
                        AndAlso CType(columnHeaderUIElement.DateTimeInterval, DateInterval).Interval = 6 Then
                        Dim startDate As DateTime = columnHeaderUIElement.DateTimeRange.StartDateTime
                        ' Splits the year at July: months 1–6 take the first string and months
                        ' 7–12 take the second, with the start year appended directly and no
                        ' separator added here.
                        If startDate.Month < 7 Then
                            textElement.Text = Language.GetString(3474) & startDate.Year
                        Else
                            textElement.Text = Language.GetString(3484) & startDate.Year
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returning False lets the control create its default child elements, which
        ''' AfterCreateChildElements then relabels.
        ''' </summary>
        Public Function BeforeCreateChildElements(ByVal parent As Infragistics.Win.UIElement) As Boolean Implements Infragistics.Win.IUIElementCreationFilter.BeforeCreateChildElements
            Return False
        End Function
    End Class
End Namespace
