Imports System.Windows
Imports System.Windows.Media
Imports Dbi.WpfControl.dbiSchedule

Partial Public Class MainWindow
    ''' <summary>
    ''' Brushes shared by the five alignment handlers on the Text page. Text drawn inside the bar
    ''' uses white in both normal and selected state. Text placed beside the bar uses black, and
    ''' dark blue when selected. Each brush is created once, so every change of alignment assigns
    ''' the same brush objects to the control.
    ''' </summary>
    Dim textInBarColor As Brush = New SolidColorBrush(Colors.White)
    Dim textOutOfBarColor As Brush = New SolidColorBrush(Colors.Black)
    Dim selectedTextInBarColor As Brush = New SolidColorBrush(Colors.White)
    Dim selectedTextOutOfBarColor As Brush = New SolidColorBrush(Colors.DarkBlue)

#Region "Initialize"
    ''' <summary>
    ''' Only loads the XAML. Each schedule's range, bars and links are built later in that control's
    ''' FirstDraw handler, so handlers that run before then must cope with rows that hold no bars
    ''' yet.
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()
    End Sub
#End Region

#Region "Page 1"

    Private Sub dbiScheduleWPF1_FirstDraw(ByVal sender As Object, ByVal e As Dbi.WpfControl.dbiSchedule.FirstDrawEventArgs)
        ' Midnight of today, so bars added at whole-day offsets line up on day boundaries. The
        ' schedule runs 30 days, from today 00:00 to the same time 30 days on.
        Dim dtMydate As New DateTime(DateTime.Today.Year, DateTime.Today.Month, DateTime.Today.Day, 0, 0, 0)
        dbiScheduleWPF1.Schedules(0).Start = dtMydate
        dbiScheduleWPF1.Schedules(0).End = dtMydate.AddDays(30)

        Dim newTimeBarItem As dbiTimeBarItem
        ' Every control on this page acts on Items(1).TimeBars(0): the alignment buttons, word
        ' wrap and its text swap all use it. This bar must therefore stay the first bar of row 1.
        newTimeBarItem = New dbiTimeBarItem(dtMydate.AddDays(6), dtMydate.AddDays(10), "This is the main text")
        dbiScheduleWPF1.Items(1).TimeBars.Add(newTimeBarItem)

        ' The bar starts on day 1, near the left edge, so scrolling right soon pushes its start
        ' out of view and shows the Text Into View option at work.
        newTimeBarItem = New dbiTimeBarItem(dtMydate.AddDays(1), dtMydate.AddDays(6), "This is for the Text Into View demo")
        dbiScheduleWPF1.Items(3).TimeBars.Add(newTimeBarItem)

        ' Row 5 bar for the Image Into View demo. StartImage and EndImage get the same value, so
        ' both ends of the bar are set alike.
        newTimeBarItem = New dbiTimeBarItem(dtMydate.AddDays(1), dtMydate.AddDays(7), "This is for the Image Into View demo")
        newTimeBarItem.StartImage = -4
        newTimeBarItem.EndImage = -4
        dbiScheduleWPF1.Items(5).TimeBars.Add(newTimeBarItem)

        If dbiScheduleWPF1 IsNot Nothing Then dbiScheduleWPF1.SchedScrollValue = 2 'Set to the middle bar.

    End Sub

    ''' <summary>
    ''' Each alignment handler pairs a TextAlign with a brush pair. The three in-bar options use the
    ''' white brushes, and the two out-of-bar options use black and dark blue. The brushes are set
    ''' on the whole control, so every bar's text colour changes, while the alignment changes only
    ''' bar 0 of row 1. The nested checks make the handler do nothing when the control, row 1 or its
    ''' first bar does not exist yet.
    ''' </summary>
    Private Sub radLeft_Checked(sender As Object, e As RoutedEventArgs)
        If dbiScheduleWPF1 IsNot Nothing Then
            If dbiScheduleWPF1.Items.Count >= 2 Then
                If dbiScheduleWPF1.Items(1).TimeBars.Count >= 1 Then
                    dbiScheduleWPF1.TimeBarForeground = textInBarColor
                    dbiScheduleWPF1.BarSelectForeground = selectedTextInBarColor
                    dbiScheduleWPF1.Items(1).TimeBars(0).TextAlign = enumBarTextAlign.LeftInBar
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same guards and white in-bar brushes as radLeft_Checked; only the alignment differs.
    ''' </summary>
    Private Sub radCenter_Checked(sender As Object, e As RoutedEventArgs)
        If dbiScheduleWPF1 IsNot Nothing Then
            If dbiScheduleWPF1.Items.Count >= 2 Then
                If dbiScheduleWPF1.Items(1).TimeBars.Count >= 1 Then
                    dbiScheduleWPF1.TimeBarForeground = textInBarColor
                    dbiScheduleWPF1.BarSelectForeground = selectedTextInBarColor
                    dbiScheduleWPF1.Items(1).TimeBars(0).TextAlign = enumBarTextAlign.CenterInBar
                End If
            End If
        End If
    End Sub

    Private Sub radRight_Checked(sender As Object, e As RoutedEventArgs)
        If dbiScheduleWPF1 IsNot Nothing Then
            If dbiScheduleWPF1.Items.Count >= 2 Then
                If dbiScheduleWPF1.Items(1).TimeBars.Count >= 1 Then
                    dbiScheduleWPF1.TimeBarForeground = textInBarColor
                    dbiScheduleWPF1.BarSelectForeground = selectedTextInBarColor
                    dbiScheduleWPF1.Items(1).TimeBars(0).TextAlign = enumBarTextAlign.RightInBar
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Left of bar puts the text outside the bar, so the black and dark blue brushes apply instead
    ''' of the white in-bar ones.
    ''' </summary>
    Private Sub radLoB_Checked(sender As Object, e As RoutedEventArgs)
        If dbiScheduleWPF1 IsNot Nothing Then
            If dbiScheduleWPF1.Items.Count >= 2 Then
                If dbiScheduleWPF1.Items(1).TimeBars.Count >= 1 Then
                    dbiScheduleWPF1.TimeBarForeground = textOutOfBarColor
                    dbiScheduleWPF1.BarSelectForeground = selectedTextOutOfBarColor
                    dbiScheduleWPF1.Items(1).TimeBars(0).TextAlign = enumBarTextAlign.LeftOutBar
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirror of radLoB_Checked, for text placed to the right of the bar.
    ''' </summary>
    Private Sub radRoB_Checked(sender As Object, e As RoutedEventArgs)
        If dbiScheduleWPF1 IsNot Nothing Then
            If dbiScheduleWPF1.Items.Count >= 2 Then
                If dbiScheduleWPF1.Items(1).TimeBars.Count >= 1 Then
                    dbiScheduleWPF1.TimeBarForeground = textOutOfBarColor
                    dbiScheduleWPF1.BarSelectForeground = selectedTextOutOfBarColor
                    dbiScheduleWPF1.Items(1).TimeBars(0).TextAlign = enumBarTextAlign.RightOutBar
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Swaps in long text and turns wrapping on for the whole control. Unlike the alignment
    ''' handlers, it does not check the control for Nothing; it checks only the row and bar counts.
    ''' </summary>
    Private Sub chkWordWrap_Checked(sender As Object, e As RoutedEventArgs)
        If dbiScheduleWPF1.Items.Count >= 2 Then
            If dbiScheduleWPF1.Items(1).TimeBars.Count >= 1 Then
                dbiScheduleWPF1.Items(1).TimeBars(0).Text = "This is some really long text to demonstrate the word wrap."
                dbiScheduleWPF1.TimeBarTextWrap = True
                If dbiScheduleWPF1.Items(1).TimeBars(0).TextAlign = enumBarTextAlign.LeftOutBar Then
                    'It's not possible to wrap when left or right aligned...move to in bar.
                    dbiScheduleWPF1.Items(1).TimeBars(0).TextAlign = enumBarTextAlign.LeftInBar
                    ' Setting IsChecked raises radLeft_Checked. That handler sets LeftInBar again
                    ' and also switches the control to the white in-bar brushes, so the text
                    ' colour matches the new alignment.
                    radLeft.IsChecked = True
                ElseIf dbiScheduleWPF1.Items(1).TimeBars(0).TextAlign = enumBarTextAlign.RightOutBar Then
                    'It's not possible to wrap when left or right aligned...move to in bar.
                    dbiScheduleWPF1.Items(1).TimeBars(0).TextAlign = enumBarTextAlign.RightInBar
                    ' As above, radRight_Checked then sets RightInBar with the white in-bar
                    ' brushes.
                    radRight.IsChecked = True
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Restores the text FirstDraw gave the bar. An alignment that the Checked handler moved into
    ''' the bar is not moved back out.
    ''' </summary>
    Private Sub chkWordWrap_Unchecked(sender As Object, e As RoutedEventArgs)
        If dbiScheduleWPF1.Items.Count >= 2 Then
            If dbiScheduleWPF1.Items(1).TimeBars.Count >= 1 Then
                dbiScheduleWPF1.Items(1).TimeBars(0).Text = "This is the main text"
                dbiScheduleWPF1.TimeBarTextWrap = False
            End If
        End If
    End Sub

    Private Sub chkDisplayDates_Checked(sender As Object, e As RoutedEventArgs)
        ' Dates are switched on Schedules(0), not on a single bar, so the setting covers every bar
        ' in that schedule.
        dbiScheduleWPF1.Schedules(0).DisplayTimeBarDates = True
    End Sub

    Private Sub chkDisplayDates_Unchecked(sender As Object, e As RoutedEventArgs)
        dbiScheduleWPF1.Schedules(0).DisplayTimeBarDates = False
    End Sub

    Private Sub chkTextInView_Checked(sender As Object, e As RoutedEventArgs)
        dbiScheduleWPF1.TextIntoView = True
        ' Checking radLeft raises radLeft_Checked, which puts the row 1 bar's text at the left
        ' inside the bar in white. The note below the schedule is then replaced with instructions
        ' for this option.
        radLeft.IsChecked = True
        txtNotes.Text = "NOTE : Move the horizontal scroll bar so that the time bar starts to go outside the viewing area. The text will be moved into the visible area."
    End Sub

    Private Sub chkTextInView_Unchecked(sender As Object, e As RoutedEventArgs)
        dbiScheduleWPF1.TextIntoView = False
        ' This note is the same text as the default in the XAML and in chkImageInView_Unchecked;
        ' change all three together.
        txtNotes.Text = "NOTE : To quickly duplicate a time bar, hold the Shift key and click and move the time bar. A new time bar will be created."

    End Sub

    Private Sub chkCustomDates_Checked(sender As Object, e As RoutedEventArgs)
        ' Both states only ask the control to redraw; no other code here reads this box.
        dbiScheduleWPF1.Invalidate()
    End Sub

    Private Sub chkCustomDates_Unchecked(sender As Object, e As RoutedEventArgs)
        dbiScheduleWPF1.Invalidate()
    End Sub

    Private Sub chkImageInView_Checked(sender As Object, e As RoutedEventArgs)
        ' The two flags are combined with Or, so the setting covers ZeroX and MaxX at once.
        ' Unchecking replaces them with None, which clears both.
        dbiScheduleWPF1.ImageIntoView = enumImageIntoView.ZeroX Or enumImageIntoView.MaxX
        ' As with Text into view, this raises radLeft_Checked and swaps the note for instructions
        ' about images.
        radLeft.IsChecked = True
        txtNotes.Text = "NOTE : Move the horizontal scroll bar so that the time bar starts to go outside the viewing area. The image will be moved into the visible area."
    End Sub

    Private Sub chkImageInView_Unchecked(sender As Object, e As RoutedEventArgs)
        dbiScheduleWPF1.ImageIntoView = enumImageIntoView.None
        txtNotes.Text = "NOTE : To quickly duplicate a time bar, hold the Shift key and click and move the time bar. A new time bar will be created."
    End Sub

#End Region

#Region "Page 2"

    ''' <summary>
    ''' Links page: two bars two rows apart, days 2 to 4 on row 1 and days 7 to 9 on row 3, joined
    ''' by a single link.
    ''' </summary>
    Private Sub dbiScheduleWPF2_FirstDraw(ByVal sender As Object, ByVal e As Dbi.WpfControl.dbiSchedule.FirstDrawEventArgs)
        Dim dtMydate As New DateTime(DateTime.Today.Year, DateTime.Today.Month, DateTime.Today.Day, 0, 0, 0)
        dbiScheduleWPF2.Schedules(0).Start = dtMydate
        dbiScheduleWPF2.Schedules(0).End = dtMydate.AddDays(30)

        Dim newTimeBarItem1 As dbiTimeBarItem
        Dim newTimeBarItem2 As dbiTimeBarItem
        newTimeBarItem1 = New dbiTimeBarItem(dtMydate.AddDays(2), dtMydate.AddDays(4))
        dbiScheduleWPF2.Items(1).TimeBars.Add(newTimeBarItem1)

        newTimeBarItem2 = New dbiTimeBarItem(dtMydate.AddDays(7), dtMydate.AddDays(9))
        dbiScheduleWPF2.Items(3).TimeBars.Add(newTimeBarItem2)

        ' This is the only link on this control, so Links(0) in every handler below refers to it.
        ' The Count guard leaves those handlers idle until it has been added.
        dbiScheduleWPF2.Links.Add(newTimeBarItem1, newTimeBarItem2)

        dbiScheduleWPF2.Schedules(0).RulerTextOffset = New Point(0, -2)


    End Sub

    ''' <summary>
    ''' The Standard button maps to Finish_to_Start. No link button starts checked, so the link
    ''' keeps the type, direction and colour it was created with until one is clicked.
    ''' </summary>
    Private Sub radStandard_Checked(sender As Object, e As RoutedEventArgs)
        If dbiScheduleWPF2 IsNot Nothing Then
            If dbiScheduleWPF2.Links.Count > 0 Then
                dbiScheduleWPF2.Links(0).LinkType = dbiLinkItem.enumLinkType.Finish_to_Start
            End If
        End If
    End Sub

    Private Sub radRecip_Checked(sender As Object, e As RoutedEventArgs)
        If dbiScheduleWPF2 IsNot Nothing Then
            If dbiScheduleWPF2.Links.Count > 0 Then
                dbiScheduleWPF2.Links(0).LinkType = dbiLinkItem.enumLinkType.Reciprocal
            End If
        End If
    End Sub

    Private Sub radDirect_Checked(sender As Object, e As RoutedEventArgs)
        If dbiScheduleWPF2 IsNot Nothing Then
            If dbiScheduleWPF2.Links.Count > 0 Then
                dbiScheduleWPF2.Links(0).LinkType = dbiLinkItem.enumLinkType.Direct
            End If
        End If
    End Sub

    ''' <summary>
    ''' The direction handlers change only LinkDirection of the single link, leaving its type and
    ''' colour as they are.
    ''' </summary>
    Private Sub radStartStart_Checked(sender As Object, e As RoutedEventArgs)
        If dbiScheduleWPF2 IsNot Nothing Then
            If dbiScheduleWPF2.Links.Count > 0 Then
                dbiScheduleWPF2.Links(0).LinkDirection = dbiLinkItem.enumLinkDirection.StartToStart
            End If
        End If
    End Sub

    Private Sub radStartEnd_Checked(sender As Object, e As RoutedEventArgs)
        If dbiScheduleWPF2 IsNot Nothing Then
            If dbiScheduleWPF2.Links.Count > 0 Then
                dbiScheduleWPF2.Links(0).LinkDirection = dbiLinkItem.enumLinkDirection.StartToEnd
            End If
        End If
    End Sub

    Private Sub radEndStart_Checked(sender As Object, e As RoutedEventArgs)
        If dbiScheduleWPF2 IsNot Nothing Then
            If dbiScheduleWPF2.Links.Count > 0 Then
                dbiScheduleWPF2.Links(0).LinkDirection = dbiLinkItem.enumLinkDirection.EndToStart
            End If
        End If
    End Sub

    Private Sub radEndEnd_Checked(sender As Object, e As RoutedEventArgs)
        If dbiScheduleWPF2 IsNot Nothing Then
            If dbiScheduleWPF2.Links.Count > 0 Then
                dbiScheduleWPF2.Links(0).LinkDirection = dbiLinkItem.enumLinkDirection.EndToEnd
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each colour click builds a new brush and assigns it as the link's Stroke.
    ''' </summary>
    Private Sub radBlack_Checked(sender As Object, e As RoutedEventArgs)
        If dbiScheduleWPF2 IsNot Nothing Then
            If dbiScheduleWPF2.Links.Count > 0 Then
                dbiScheduleWPF2.Links(0).Stroke = New SolidColorBrush(Colors.Black)
            End If
        End If
    End Sub

    Private Sub radRed_Checked(sender As Object, e As RoutedEventArgs)
        If dbiScheduleWPF2 IsNot Nothing Then
            If dbiScheduleWPF2.Links.Count > 0 Then
                dbiScheduleWPF2.Links(0).Stroke = New SolidColorBrush(Colors.Red)
            End If
        End If
    End Sub

    Private Sub radBlue_Checked(sender As Object, e As RoutedEventArgs)
        If dbiScheduleWPF2 IsNot Nothing Then
            If dbiScheduleWPF2.Links.Count > 0 Then
                dbiScheduleWPF2.Links(0).Stroke = New SolidColorBrush(Colors.Blue)
            End If
        End If
    End Sub


#End Region

#Region "Page 3"

    Private Sub dbiScheduleWPF3_FirstDraw(sender As Object, e As Dbi.WpfControl.dbiSchedule.FirstDrawEventArgs)
        ' Images are added in the order image1, image2, image3, so their positions in Images
        ' follow that order. The three Image elements are collapsed in the layout and serve only
        ' as sources.
        dbiScheduleWPF3.Images.Add(image1.Source)
        dbiScheduleWPF3.Images.Add(image2.Source)
        dbiScheduleWPF3.Images.Add(image3.Source)

        Dim newBrush As Brush = New SolidColorBrush(Colors.DarkBlue)
        ' Only the first bar of row 4 is recoloured, and only when that row holds at least two
        ' bars; this handler adds no bars itself.
        If dbiScheduleWPF3.Items.Count >= 5 Then
            If dbiScheduleWPF3.Items(4).TimeBars.Count >= 2 Then
                dbiScheduleWPF3.Items(4).TimeBars(0).Background = newBrush
            End If
        End If

    End Sub


#End Region

#Region "Page 4"

    ''' <summary>
    ''' Overlaps page: rows 1 and 3 each get two bars whose dates overlap.
    ''' </summary>
    Private Sub dbiScheduleWPF4_FirstDraw(ByVal sender As Object, ByVal e As Dbi.WpfControl.dbiSchedule.FirstDrawEventArgs)
        Dim dtMydate As New DateTime(DateTime.Today.Year, DateTime.Today.Month, DateTime.Today.Day, 0, 0, 0)
        dbiScheduleWPF4.Schedules(0).Start = dtMydate
        dbiScheduleWPF4.Schedules(0).End = dtMydate.AddDays(30)

        Dim newTimeBarItem As dbiTimeBarItem
        ' Row 1 holds days 2 to 7 and days 5 to 10, which share days 5 to 7. Neither bar sets its
        ' own OverlapStroke.
        newTimeBarItem = New dbiTimeBarItem(dtMydate.AddDays(2), dtMydate.AddDays(7))     'These first 2 overlap
        dbiScheduleWPF4.Items(1).TimeBars.Add(newTimeBarItem)

        newTimeBarItem = New dbiTimeBarItem(dtMydate.AddDays(5), dtMydate.AddDays(10))
        dbiScheduleWPF4.Items(1).TimeBars.Add(newTimeBarItem)

        ' Row 3 holds days 5 to 10 and days 8 to 13, which share days 8 to 10. Each of these bars
        ' sets its own OverlapStroke, turquoise and green.
        newTimeBarItem = New dbiTimeBarItem(dtMydate.AddDays(5), dtMydate.AddDays(10), "This time bar uses its own overlap stroke.")     'These first 2 overlap
        newTimeBarItem.OverlapStroke = New SolidColorBrush(Colors.Turquoise)
        dbiScheduleWPF4.Items(3).TimeBars.Add(newTimeBarItem)

        newTimeBarItem = New dbiTimeBarItem(dtMydate.AddDays(8), dtMydate.AddDays(13), "This time bar uses its own overlap stroke.")
        newTimeBarItem.OverlapStroke = New SolidColorBrush(Colors.Green)
        dbiScheduleWPF4.Items(3).TimeBars.Add(newTimeBarItem)

        dbiScheduleWPF4.Schedules(0).RulerTextOffset = New Point(0, -2)

    End Sub

    Private Sub dbiScheduleWPF4_ScheduleMouseMove(ByVal sender As Object, ByVal e As Dbi.WpfControl.dbiSchedule.ScheduleMouseMoveEventArgs)
        ' Runs on each mouse move over the control and rewrites the label with the number of bars
        ' TimeBarsAt returns at the pointer position.
        txtBars.Content = "Number of Time Bars Under Mouse : " & dbiScheduleWPF4.TimeBarsAt(e.Position, True).Count.ToString
    End Sub

    ''' <summary>
    ''' Passes the second bar added to row 1 and to row 3 to BarToBack; that is the later bar of
    ''' each overlapping pair. Each row is checked for two bars before its bar is indexed.
    ''' </summary>
    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        If dbiScheduleWPF4 IsNot Nothing Then
            If dbiScheduleWPF4.Items.Count >= 2 Then
                If dbiScheduleWPF4.Items(1).TimeBars.Count >= 2 Then dbiScheduleWPF4.BarToBack(dbiScheduleWPF4.Items(1).TimeBars(1))
                If dbiScheduleWPF4.Items(3).TimeBars.Count >= 2 Then dbiScheduleWPF4.BarToBack(dbiScheduleWPF4.Items(3).TimeBars(1))
            End If
        End If
    End Sub

#End Region

#Region "Page 5"
    ''' <summary>
    ''' Filter page on an hourly scale running from midnight to 23:00. Bars are tagged through Data,
    ''' 1 for green and 2 for blue, and ShowBars reads that tag.
    ''' </summary>
    Private Sub dbiScheduleWPF5_FirstDraw(ByVal sender As Object, ByVal e As Dbi.WpfControl.dbiSchedule.FirstDrawEventArgs)
        Dim dtMydate As New DateTime(DateTime.Today.Year, DateTime.Today.Month, DateTime.Today.Day, 0, 0, 0)

        dbiScheduleWPF5.Schedules(0).TimeType = enumTimeType.Hour
        dbiScheduleWPF5.Schedules(0).Start = dtMydate
        dbiScheduleWPF5.Schedules(0).End = dtMydate.AddHours(23)

        Dim newTimeBarItem1 As dbiTimeBarItem
        ' Green bar on row 1, from 01:00 to 04:10 (60 to 250 minutes).
        newTimeBarItem1 = New dbiTimeBarItem(dtMydate.AddMinutes(60), dtMydate.AddMinutes(250))
        newTimeBarItem1.Background = New SolidColorBrush(Colors.Green)
        newTimeBarItem1.Data = 1
        dbiScheduleWPF5.Items(1).TimeBars.Add(newTimeBarItem1)

        Dim newTimeBarItem2 As dbiTimeBarItem
        newTimeBarItem2 = New dbiTimeBarItem(dtMydate.AddMinutes(330), dtMydate.AddMinutes(500))
        newTimeBarItem2.Background = New SolidColorBrush(Colors.Green)
        newTimeBarItem2.Data = 1
        dbiScheduleWPF5.Items(4).TimeBars.Add(newTimeBarItem2)


        Dim newTimeBarItem3 As dbiTimeBarItem
        newTimeBarItem3 = New dbiTimeBarItem(dtMydate.AddMinutes(620), dtMydate.AddMinutes(800))
        newTimeBarItem3.Background = New SolidColorBrush(Colors.Green)
        newTimeBarItem3.Data = 1
        dbiScheduleWPF5.Items(5).TimeBars.Add(newTimeBarItem3)

        Dim newTimeBarItem4 As dbiTimeBarItem
        ' Blue bar on row 1 from 09:50 to 15:00 (590 to 900 minutes), sharing the row with the
        ' first green bar.
        newTimeBarItem4 = New dbiTimeBarItem(dtMydate.AddMinutes(590), dtMydate.AddMinutes(900))
        newTimeBarItem4.Background = New SolidColorBrush(Colors.Blue)
        newTimeBarItem4.Data = 2
        dbiScheduleWPF5.Items(1).TimeBars.Add(newTimeBarItem4)

        Dim newTimeBarItem7 As dbiTimeBarItem
        ' Blue bar on row 2, from 07:30 to 09:00; a link below joins it to the first green bar.
        newTimeBarItem7 = New dbiTimeBarItem(dtMydate.AddMinutes(450), dtMydate.AddMinutes(540))
        newTimeBarItem7.Background = New SolidColorBrush(Colors.Blue)
        newTimeBarItem7.Data = 2
        dbiScheduleWPF5.Items(2).TimeBars.Add(newTimeBarItem7)

        Dim newTimeBarItem8 As dbiTimeBarItem
        newTimeBarItem8 = New dbiTimeBarItem(dtMydate.AddMinutes(120), dtMydate.AddMinutes(300))
        newTimeBarItem8.Background = New SolidColorBrush(Colors.Blue)
        newTimeBarItem8.Data = 2
        dbiScheduleWPF5.Items(6).TimeBars.Add(newTimeBarItem8)


        ' The purple bar is the only one given no Data, so which filter shows it depends on the
        ' control's default Data value.
        Dim newTimeBarItem5 As dbiTimeBarItem
        newTimeBarItem5 = New dbiTimeBarItem(dtMydate.AddMinutes(500), dtMydate.AddMinutes(700))
        newTimeBarItem5.Background = New SolidColorBrush(Colors.Purple)
        dbiScheduleWPF5.Items(5).TimeBars.Add(newTimeBarItem5)

        ' Every link joins a green bar to a blue one, in either order, so both single-colour
        ' filters hide one end of each link.
        dbiScheduleWPF5.Links.Add(newTimeBarItem1, newTimeBarItem7)
        dbiScheduleWPF5.Links.Add(newTimeBarItem8, newTimeBarItem2)
        dbiScheduleWPF5.Links.Add(newTimeBarItem2, newTimeBarItem4)


        dbiScheduleWPF5.Schedules(0).RulerTextOffset = New Point(0, -2)

    End Sub

    ''' <summary>
    ''' The filter buttons use Click rather than Checked, so ShowBars never runs while the window
    ''' loads; Show all bars starts checked.
    ''' </summary>
    Private Sub radBothBars_Click(sender As Object, e As RoutedEventArgs)
        ShowBars(0)
    End Sub

    Private Sub radGreenBars_Click(sender As Object, e As RoutedEventArgs)
        ShowBars(1)
    End Sub

    Private Sub radBlueBars_Click(sender As Object, e As RoutedEventArgs)
        ShowBars(2)
    End Sub

    ''' <summary>
    ''' Sets Visible on every bar of every row. nType 0 shows all bars; otherwise a bar shows only
    ''' when its Data equals nType. For example, ShowBars(2) keeps the blue bars on rows 1, 2 and 6
    ''' visible and hides the three green bars. Because each bar is set either way, switching
    ''' filters never leaves bars hidden by the previous choice.
    ''' </summary>
    Private Sub ShowBars(ByVal nType As Integer)

        For nItem As Integer = 0 To dbiScheduleWPF5.Items.Count - 1
            For nBar As Integer = 0 To dbiScheduleWPF5.Items(nItem).TimeBars.Count - 1
                Dim nBarType As Integer = dbiScheduleWPF5.Items(nItem).TimeBars(nBar).Data
                If nType = 0 Or nType = nBarType Then
                    dbiScheduleWPF5.Items(nItem).TimeBars(nBar).Visible = True
                Else
                    dbiScheduleWPF5.Items(nItem).TimeBars(nBar).Visible = False
                End If
            Next
        Next
    End Sub

#End Region


End Class
