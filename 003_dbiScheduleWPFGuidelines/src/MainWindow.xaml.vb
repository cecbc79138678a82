Imports System.Windows
Imports Dbi.WpfControl.dbiSchedule

''' <summary>
''' Interaction logic for MainWindow.xaml
''' </summary>
Partial Public Class MainWindow

  ''' <summary>
  ''' Sets up the first schedule on its first draw: a ruler at the top, a range from midnight to
  ''' 23:00 today, and four guide lines. Schedules(0) is read before the Add, so the control must
  ''' already hold at least one schedule when this runs.
  ''' </summary>
  Private Sub dbiScheduleWPF1_FirstDraw(sender As Object, e As FirstDrawEventArgs)

    ' Set the alignment of the first ruler to the top
    dbiScheduleWPF1.Schedules(0).RulerAlign = enumRulerAlign.Top

    ' Set the display time for the schedule object
    Dim beginDateTime As Date = New Date(Date.Today.Year, Date.Today.Month, Date.Today.Day, 0, 0, 0)
    Dim newSchedule = New dbiScheduleObject
    ' The new schedule object is appended after the existing one. The Start, End and guide-line
    ' settings below are all applied to Schedules(0).
    dbiScheduleWPF1.Schedules.Add(newSchedule)
    dbiScheduleWPF1.Schedules(0).Start = beginDateTime
    ' Both align buttons use this Start and End as their search bounds, so moving them changes
    ' which guide lines can be chosen.
    dbiScheduleWPF1.Schedules(0).End = beginDateTime.AddHours(23)

    ' Create a guide line at 2:06 AM
    Dim newGuideLine As dbiGuideLine
    newGuideLine = New dbiGuideLine
    newGuideLine.LineTime = New Date(beginDateTime.Year, beginDateTime.Month, beginDateTime.Day, 2, 6, 0)
    ' ImageIndex picks an entry from the control's Images. The four lines use indices 0 to 3, and
    ' GuideLineClick uses index 4 only when the list holds more than four images.
    newGuideLine.ImageIndex = 0
    dbiScheduleWPF1.Schedules(0).GuideLines.Add(newGuideLine)

    ' Add another guide line at 4:08 AM to data store and set it to blue
    newGuideLine = New dbiGuideLine
    newGuideLine.LineTime = New Date(beginDateTime.Year, beginDateTime.Month, beginDateTime.Day, 4, 8, 0)
    newGuideLine.ImageIndex = 3
    newGuideLine.Stroke = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Blue)
    dbiScheduleWPF1.Schedules(0).GuideLines.Add(newGuideLine)

    ' Add another guide line at 10:30 AM to data store and set it to orange with a 1.25 thickness
    newGuideLine = New dbiGuideLine
    newGuideLine.LineTime = New Date(beginDateTime.Year, beginDateTime.Month, beginDateTime.Day, 10, 30, 0)
    newGuideLine.ImageIndex = 1
    newGuideLine.Stroke = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Orange)
    newGuideLine.StrokeThickness = 1.25
    dbiScheduleWPF1.Schedules(0).GuideLines.Add(newGuideLine)

    ' Add another guide line at 12:00 PM to data store and set to green
    newGuideLine = New dbiGuideLine
    newGuideLine.LineTime = New Date(beginDateTime.Year, beginDateTime.Month, beginDateTime.Day, 12, 0, 0)
    newGuideLine.ImageIndex = 2
    newGuideLine.Stroke = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Green)
    dbiScheduleWPF1.Schedules(0).GuideLines.Add(newGuideLine)

  End Sub

  ''' <summary>
  ''' The insert, move and size handlers all label a bar through setText, so its text keeps matching
  ''' its times. The align buttons call setText themselves after changing Start and End.
  ''' </summary>
  Private Sub dbiScheduleWPF1_AfterTimeBarInserted(sender As Object, e As AfterTimeBarInsertedEventArgs)
    ' Always set a text description when creating new time bar items
    e.TimeBarItem.Text = setText(e.TimeBarItem.Start, e.TimeBarItem.End)
  End Sub

  Private Sub dbiScheduleWPF1_AfterTimeBarMoved(sender As Object, e As AfterTimeBarMovedEventArgs)
    ' Always set a text description when moving time bar items
    e.TimeBarItem.Text = setText(e.TimeBarItem.Start, e.TimeBarItem.End)
  End Sub

  Private Sub dbiScheduleWPF1_AfterTimeBarSized(sender As Object, e As AfterTimeBarSizedEventArgs)
    ' Always set a text description when sizing time bar items
    e.TimeBarItem.Text = setText(e.TimeBarItem.Start, e.TimeBarItem.End)
  End Sub

  ''' <summary>
  ''' Only a line flagged as new is recoloured purple; clicking an existing line leaves its look
  ''' unchanged. The Count check stops ImageIndex 4 from being set when the image list is too short
  ''' to hold it.
  ''' </summary>
  Private Sub dbiScheduleWPF1_GuideLineClick(sender As Object, e As GuideLineClickEventArgs)
    ' Set the guide line to a purple color if it is clicked
    If e.NewGuideLine Then
      e.GuideLine.Stroke = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Purple)
      If dbiScheduleWPF1.Images.Count > 4 Then
        e.GuideLine.ImageIndex = 4
      End If
    End If
  End Sub

  ''' <summary>
  ''' The Nothing check skips the mode change if Checked fires before the schedule field is
  ''' assigned, for example while the window is loading.
  ''' </summary>
  Private Sub optEdit_Checked(sender As Object, e As System.Windows.RoutedEventArgs)
    If Not (dbiScheduleWPF1 Is Nothing) Then
      dbiScheduleWPF1.EditMode = enumEditMode.Normal
    End If
  End Sub

  Private Sub optSelect_Checked(sender As Object, e As System.Windows.RoutedEventArgs)
    If Not (dbiScheduleWPF1 Is Nothing) Then
      dbiScheduleWPF1.EditMode = enumEditMode.Select
    End If
  End Sub

  Private Sub optGuide_Checked(sender As Object, e As System.Windows.RoutedEventArgs)
    If Not (dbiScheduleWPF1 Is Nothing) Then
      dbiScheduleWPF1.EditMode = enumEditMode.GuideLine
    End If
  End Sub

  ''' <summary>
  ''' Neither position button starts checked, so the control's own guide-line position stays until
  ''' the user picks one.
  ''' </summary>
  Private Sub optBehind_Checked(sender As Object, e As System.Windows.RoutedEventArgs)
    If Not (dbiScheduleWPF1 Is Nothing) Then
      dbiScheduleWPF1.GuideLinePosition = enumGuideLinePosition.Behind
    End If
  End Sub

  Private Sub optOver_Checked(sender As Object, e As System.Windows.RoutedEventArgs)
    If Not (dbiScheduleWPF1 Is Nothing) Then
      dbiScheduleWPF1.GuideLinePosition = enumGuideLinePosition.Over
    End If
  End Sub

  ''' <summary>
  ''' Finds the earliest start among the selected bars, then the guide line at or before it that
  ''' lies closest. Every selected bar is then moved to start on that line, keeping its length.
  ''' Example: bars starting at 3:00 and 5:00 give 3:00, with a seed gap of 3 h from the 0:00
  ''' schedule start. The 2:06 line is 54 min back and is chosen, and the later lines give negative
  ''' gaps and are skipped. Both bars then start at 2:06.
  ''' </summary>
  Private Sub btnLeft_Click(sender As Object, e As System.Windows.RoutedEventArgs)
    ' The search starts from the schedule End so that any bar start inside the range replaces it.
    Dim currentTime As Date = dbiScheduleWPF1.Schedules(0).End
    Dim alignGuideLine As dbiGuideLine = Nothing
    If dbiScheduleWPF1.SelectedTimeBars().Count > 0 Then
      For Each sTimeBarItem As dbiTimeBarItem In dbiScheduleWPF1.SelectedTimeBars()
        If sTimeBarItem.Start < currentTime Then
          currentTime = sTimeBarItem.Start
        End If
      Next
      Dim diffSpan As TimeSpan, currentDifferenceSpan As TimeSpan
      ' Seeding the gap with the distance back to the schedule Start limits candidates to lines
      ' after that Start. Because the comparison is strict, a line exactly at Start is never
      ' chosen, and on equal gaps the first line in the collection wins.
      currentDifferenceSpan = currentTime.Subtract(dbiScheduleWPF1.Schedules(0).Start)
      For Each sGuideLine As dbiGuideLine In dbiScheduleWPF1.Schedules(0).GuideLines
        diffSpan = currentTime.Subtract(sGuideLine.LineTime)
        ' A negative gap means the line lies to the right of the earliest start, so it cannot be
        ' used for left alignment.
        If diffSpan.TotalSeconds >= 0 Then
          If currentDifferenceSpan.TotalSeconds > diffSpan.TotalSeconds Then
            alignGuideLine = sGuideLine
            currentDifferenceSpan = diffSpan
          End If
        End If
      Next
      If alignGuideLine Is Nothing Then
        MessageBox.Show("There are no guidelines to left align the selected bars to.  " & _
                                                 "Please place a guideline to the left of the selected time bars.", _
                                                 "Unable to left align Time Bars", _
                                                 MessageBoxButton.OK)
      Else
        ' All selected bars get the same start, so bars of different lengths end up stacked on the
        ' line rather than keeping their relative offsets.
        For Each sTimeBarItem As dbiTimeBarItem In dbiScheduleWPF1.SelectedTimeBars()
          diffSpan = sTimeBarItem.End.Subtract(sTimeBarItem.Start)
          sTimeBarItem.Start = alignGuideLine.LineTime
          sTimeBarItem.End = sTimeBarItem.Start.Add(diffSpan)
          sTimeBarItem.Text = setText(sTimeBarItem.Start, sTimeBarItem.End)
        Next
      End If
    Else
      MessageBox.Show("There are no time bars selected.  Please select at " & _
                                               "least one time bar before selecting to left align.", _
                                               "Unable to left align Time Bars", _
                                               MessageBoxButton.OK)
    End If

  End Sub

  ''' <summary>
  ''' Mirrors the left alignment, using the latest end of the selected bars and the nearest guide
  ''' line at or after it. Example: bars ending at 9:00 and 11:00 give 11:00, with a seed gap of 12
  ''' h to the 23:00 end. The 12:00 line is 1 h away and is chosen, so a 2 h bar becomes 10:00 to
  ''' 12:00.
  ''' </summary>
  Private Sub btnRight_Click(sender As Object, e As System.Windows.RoutedEventArgs)
    Dim currentTime As Date = dbiScheduleWPF1.Schedules(0).Start
    Dim alignGuideLine As dbiGuideLine = Nothing
    If dbiScheduleWPF1.SelectedTimeBars().Count > 0 Then
      For Each sTimeBarItem As dbiTimeBarItem In dbiScheduleWPF1.SelectedTimeBars()
        If sTimeBarItem.End > currentTime Then
          currentTime = sTimeBarItem.End
        End If
      Next
      Dim diffSpan As TimeSpan, currentDifferenceSpan As TimeSpan
      ' Seeding with the distance to the schedule End limits candidates to lines before End. A
      ' line exactly at End is not chosen.
      currentDifferenceSpan = dbiScheduleWPF1.Schedules(0).End.Subtract(currentTime)
      For Each sGuideLine As dbiGuideLine In dbiScheduleWPF1.Schedules(0).GuideLines
        diffSpan = sGuideLine.LineTime.Subtract(currentTime)
        If diffSpan.TotalSeconds >= 0 Then
          If currentDifferenceSpan.TotalSeconds > diffSpan.TotalSeconds Then
            alignGuideLine = sGuideLine
            currentDifferenceSpan = diffSpan
          End If
        End If
      Next
      If alignGuideLine Is Nothing Then
        MessageBox.Show("There are no guidelines to right align the selected bars to.  " & _
                                                 "Please place a guideline to the right of the selected time bars.", _
                                                 "Unable to right align Time Bars", _
                                                 MessageBoxButton.OK)
      Else
        For Each sTimeBarItem As dbiTimeBarItem In dbiScheduleWPF1.SelectedTimeBars()
          diffSpan = sTimeBarItem.End.Subtract(sTimeBarItem.Start)
          ' End is set first and Start is then derived from it, so each bar keeps its original
          ' length.
          sTimeBarItem.End = alignGuideLine.LineTime
          sTimeBarItem.Start = sTimeBarItem.End.Subtract(diffSpan)
          sTimeBarItem.Text = setText(sTimeBarItem.Start, sTimeBarItem.End)
        Next
      End If
    Else
      MessageBox.Show("There are no time bars selected.  Please select at " & _
                                               "least one time bar before selecting to right align.", _
                                               "Unable to right align Time Bars", _
                                               MessageBoxButton.OK)
    End If
  End Sub

  Private Sub btnClear_Click(sender As Object, e As System.Windows.RoutedEventArgs)
    ' This removes every guide line from the first schedule. After that, either align button shows
    ' its no-guideline message until a new line is placed. Invalidate redraws the control so the
    ' removed lines disappear at once.
    dbiScheduleWPF1.Schedules(0).GuideLines.Clear()
    dbiScheduleWPF1.Invalidate()
  End Sub

  ''' <summary>
  ''' ToShortTimeString follows the current culture, so for example en-US gives "2:06 AM - 4:08 AM".
  ''' </summary>
  Private Function setText(startDateTime As Date, endDateTime As Date) As String
    Return startDateTime.ToShortTimeString() & " - " & endDateTime.ToShortTimeString()
  End Function

  ''' <summary>
  ''' Keeps the mode buttons in step when the control changes its edit mode itself. Checking a
  ''' button raises its Checked handler, which sets the same mode again. Any other mode unchecks all
  ''' three buttons.
  ''' </summary>
  Private Sub dbiScheduleWPF1_EditModeChanged(sender As Object, e As EditModeChangedEventArgs) Handles dbiScheduleWPF1.EditModeChanged
    Select Case e.EditMode
      Case enumEditMode.Normal
        optEdit.IsChecked = True
      Case enumEditMode.Select
        optSelect.IsChecked = True
      Case enumEditMode.GuideLine
        optGuide.IsChecked = True
      Case Else
        optEdit.IsChecked = False
        optGuide.IsChecked = False
        optSelect.IsChecked = False
    End Select
  End Sub

End Class
