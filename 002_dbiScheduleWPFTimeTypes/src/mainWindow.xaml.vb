Imports Dbi.WpfControl.dbiSchedule

Partial Public Class MainWindow
    ''' <summary>
    ''' Runs once when the control first draws. It builds the single schedule that every other
    ''' handler reaches as Schedules(0), then sets the option controls so their handlers apply the
    ''' starting settings.
    ''' </summary>
    Private Sub dbiScheduleWPF1_FirstDraw(ByVal sender As Object, ByVal e As FirstDrawEventArgs) Handles dbiScheduleWPF1.FirstDraw
        ' The bar starts at today's midnight, built from the year, month and day of the current
        ' time.
        Dim sFirstDate As DateTime = New Date(Date.Now.Year, Date.Now.Month, Date.Now.Day, 0, 0, 0)

        ''add a new schedule item
        Dim dbiSchedule As New dbiScheduleObject

        dbiSchedule.Start = sFirstDate
        ' The end is 50 whole days after the start, so a bar starting at midnight also ends at
        ' midnight, 50 days later.
        dbiSchedule.[End] = sFirstDate.AddDays(50)

        ' The bar must be added before the IsChecked assignments below, because the handlers they
        ' fire all read Schedules(0).
        Me.dbiScheduleWPF1.Schedules.Add(dbiSchedule)

        ''add further properties
        dbiScheduleWPF1.HeaderHeight = 60 ''need headerheight in addition

        ' Checking this box runs chkMajorTimeLine_Checked, which sets MajorTimeLine to True.
        chkMajorTimeLine.IsChecked = True

        ' The month and year formats are chosen before the time type. optYearWeeks_Checked sets
        ' TimeDistance to 3, and optHours_Checked then sets it to 60. Because the time type is set
        ' last, its TimeDistance is the one that stays.
        optMonthDates.IsChecked = True
        optYearWeeks.IsChecked = True

        optHours.IsChecked = True
        optOver.IsChecked = True

        optYesSnap.IsChecked = True
    End Sub

    Private Sub optHours_Checked(sender As Object, e As System.Windows.RoutedEventArgs)
        ' Each time type handler sets the same four values for the bar: TimeType, DateFormat,
        ' RulerDivisions and the control's TimeDistance. Across the handlers, TimeDistance is 60
        ' for hours, 24 for days and weeks, 8 for months, and 3, 2 or 1 for years.
        dbiScheduleWPF1.Schedules(0).TimeType = enumTimeType.Hours
        dbiScheduleWPF1.Schedules(0).DateFormat = "dddd, MMMM d/yyyy"
        dbiScheduleWPF1.Schedules(0).RulerDivisions = 4
        dbiScheduleWPF1.TimeDistance = 60
    End Sub

    Private Sub optDays_Checked(sender As Object, e As System.Windows.RoutedEventArgs)
        dbiScheduleWPF1.Schedules(0).TimeType = enumTimeType.Days
        dbiScheduleWPF1.Schedules(0).DateFormat = "MMMM d/yyyy"
        dbiScheduleWPF1.Schedules(0).RulerDivisions = 2
        dbiScheduleWPF1.TimeDistance = 24
    End Sub

    Private Sub optWeeks_Checked(sender As Object, e As System.Windows.RoutedEventArgs)
        dbiScheduleWPF1.Schedules(0).TimeType = enumTimeType.Weeks
        dbiScheduleWPF1.Schedules(0).DateFormat = "MMMM d/yyyy"
        dbiScheduleWPF1.Schedules(0).RulerDivisions = 2
        dbiScheduleWPF1.TimeDistance = 24
    End Sub

    Private Sub optMonths_Checked(sender As Object, e As System.Windows.RoutedEventArgs)
        dbiScheduleWPF1.Schedules(0).TimeType = enumTimeType.Months
        dbiScheduleWPF1.Schedules(0).DateFormat = "MMMM/yyyy"
        dbiScheduleWPF1.Schedules(0).RulerDivisions = 7
        dbiScheduleWPF1.TimeDistance = 8
    End Sub

    Private Sub optYears_Checked(sender As Object, e As System.Windows.RoutedEventArgs)
        dbiScheduleWPF1.Schedules(0).TimeType = enumTimeType.Years
        dbiScheduleWPF1.Schedules(0).DateFormat = "MMMM d/yyyy"
        ' Years use no ruler divisions. TimeDistance comes from the current YearFormat, using the
        ' same values the year format handlers set. A YearFormat outside these three cases leaves
        ' TimeDistance as it was.
        dbiScheduleWPF1.Schedules(0).RulerDivisions = 0
        Select Case dbiScheduleWPF1.Schedules(0).YearFormat
            Case enumYearFormat.Weeks
                dbiScheduleWPF1.TimeDistance = 3
            Case enumYearFormat.Months
                dbiScheduleWPF1.TimeDistance = 2
            Case enumYearFormat.Quarters
                dbiScheduleWPF1.TimeDistance = 1
        End Select
    End Sub

    Private Sub chkDisplayDays_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles chkDisplayDays.Checked, chkDisplayDays.Unchecked
        ' This runs on both Checked and Unchecked, so DisplayDays always follows the box's state.
        dbiScheduleWPF1.Schedules(0).DisplayDays = chkDisplayDays.IsChecked
    End Sub

    Private Sub optLeft_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles optLeft.Checked
        dbiScheduleWPF1.Schedules(0).RulerAlign = enumRulerAlign.Left
        ' Left, Right and Centre set LineMaxSize to 10, while Overlay sets it to 4.
        dbiScheduleWPF1.Schedules(0).LineMaxSize = 10
    End Sub

    Private Sub optRight_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles optRight.Checked
        dbiScheduleWPF1.Schedules(0).RulerAlign = enumRulerAlign.Right
        dbiScheduleWPF1.Schedules(0).LineMaxSize = 10
    End Sub

    Private Sub optCenter_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles optCenter.Checked
        dbiScheduleWPF1.Schedules(0).RulerAlign = enumRulerAlign.Centre
        dbiScheduleWPF1.Schedules(0).LineMaxSize = 10
    End Sub

    Private Sub optOver_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles optOver.Checked
        dbiScheduleWPF1.Schedules(0).RulerAlign = enumRulerAlign.Overlay
        dbiScheduleWPF1.Schedules(0).LineMaxSize = 4
    End Sub

    Private Sub optMonthWeeks_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles optMonthWeeks.Checked
        dbiScheduleWPF1.Schedules(0).MonthFormat = enumMonthFormat.Weeks
    End Sub

    Private Sub optMonthDates_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles optMonthDates.Checked
        dbiScheduleWPF1.Schedules(0).MonthFormat = enumMonthFormat.Dates
    End Sub

    Private Sub optYearWeeks_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles optYearWeeks.Checked
        ' TimeDistance is set along with the format, using the value optYears_Checked picks for
        ' Weeks.
        dbiScheduleWPF1.Schedules(0).YearFormat = enumYearFormat.Weeks
        dbiScheduleWPF1.TimeDistance = 3
    End Sub

    Private Sub optYearMonths_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles optYearMonths.Checked
        dbiScheduleWPF1.Schedules(0).YearFormat = enumYearFormat.Months
        dbiScheduleWPF1.TimeDistance = 2
    End Sub

    Private Sub optYearQuarters_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles optYearQuarters.Checked
        dbiScheduleWPF1.Schedules(0).YearFormat = enumYearFormat.Quarters
        dbiScheduleWPF1.TimeDistance = 1
    End Sub

    Private Sub optYesSnap_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles optYesSnap.Checked
        ' Snap mode is a property of the whole control, not of the bar.
        dbiScheduleWPF1.SnapToDivisions = enumSnapToDivisions.YesOnEndChange
    End Sub

    Private Sub optNoSnap_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles optNoSnap.Checked
        dbiScheduleWPF1.SnapToDivisions = enumSnapToDivisions.NoChangeAllowed

    End Sub

    Private Sub dbiScheduleWPF1_ValuePoint(ByVal sender As Object, ByVal e As ValuePointEventArgs) Handles dbiScheduleWPF1.ValuePoint
        ' Rewrites ruler labels only on the Years scale. Months labels get a trailing period. For
        ' Quarters, the label is rebuilt from the value with leading spaces trimmed, so a value of
        ' 3 becomes "3 Qtr". Any other combination keeps the control's own text.
        If dbiScheduleWPF1.Schedules(0).TimeType = enumTimeType.Years And dbiScheduleWPF1.Schedules(0).YearFormat = enumYearFormat.Months Then
            e.Text = e.Text & "."
        ElseIf dbiScheduleWPF1.Schedules(0).TimeType = enumTimeType.Years And dbiScheduleWPF1.Schedules(0).YearFormat = enumYearFormat.Quarters Then
            e.Text = e.Value.ToString().TrimStart & " Qtr"
        End If
    End Sub

    'major time scheduled items:
    ''' <summary>
    ''' set color to the propper one
    ''' </summary>
    Private Sub chkMajorTimeSced_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ' The stroke brush is set before the flag is enabled. Unchecking clears only the flag, so
        ' this brush stays assigned.
        dbiScheduleWPF1.Schedules(0).MajorSchedStroke = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(43, 87, 154))
        dbiScheduleWPF1.Schedules(0).MajorTimeLineSched = True
    End Sub

    Private Sub chkMajorTimeSced_Unchecked(sender As System.Object, e As System.Windows.RoutedEventArgs)
        dbiScheduleWPF1.Schedules(0).MajorTimeLineSched = False
    End Sub

    Private Sub chkMajorTimeLine_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles chkMajorTimeLine.Checked, chkMajorTimeLine.Unchecked
        ' This runs on both Checked and Unchecked, so MajorTimeLine always matches the box.
        dbiScheduleWPF1.Schedules(0).MajorTimeLine = chkMajorTimeLine.IsChecked
    End Sub

    Private Sub chkMajorTimeLine_Unchecked(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ' On uncheck, this runs together with chkMajorTimeLine_Checked, so unchecking clears both
        ' MajorTimeLine and MajorTimeLineRuler. Checking the box again sets only MajorTimeLine.
        dbiScheduleWPF1.Schedules(0).MajorTimeLineRuler = False
    End Sub

End Class
