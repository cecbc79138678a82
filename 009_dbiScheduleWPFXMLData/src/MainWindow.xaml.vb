Imports System.Windows
Imports System.Windows.Controls
Imports Dbi.WpfControl.dbiSchedule

Partial Public Class MainWindow
    ''' <summary>
    ''' Created in the constructor and used by both buttons to save and reload everything shown in
    ''' dbiScheduleWPF1 through the XML database.
    ''' </summary>
    Private WithEvents myScheduleDB As dbiScheduleWPFDB.dbiScheduleWPFDB

    ''' <summary>
    ''' The database object is built only after InitializeComponent, because before that call
    ''' dbiScheduleWPF1 is still Nothing.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        'This is the constructor call for making sure database is created if it doesn't exist and
        'initializing certain recordsets   
        myScheduleDB = New dbiScheduleWPFDB.dbiScheduleWPFDB(dbiScheduleWPF1, "")
        myScheduleDB.LoadCompleteMessage = True
        myScheduleDB.SaveCompleteMessage = True
    End Sub

    ''' <summary>
    ''' The load button is enabled only if a save has succeeded in this run or in an earlier one, as
    ''' recorded in the persisted DBSaved setting.
    ''' </summary>
    Private Sub MainWindow_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        ' Insert code required on page loading
        ButtonLoadFromXMLDB.IsEnabled = My.Settings.Item("DBSaved")
    End Sub

    ''' <summary>
    ''' If the calendar holds more than one selected date, the second date in the collection drives
    ''' the schedule; otherwise the single selected date does.
    ''' </summary>
    Private Sub Calendar1_SelectedDatesChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles Calendar1.SelectedDatesChanged
        If Calendar1.SelectedDates.Count > 1 Then
            setScheduleObject(Calendar1.SelectedDates.Item(1))
        Else
            setScheduleObject(CDate(Calendar1.SelectedDate))
        End If
    End Sub

    Private Sub ButtonSave2XMLDB_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonSave2XMLDB.Click
        Dim myException As Exception = Nothing

        ' SaveAll2XMLDB returns an Exception instead of throwing one, so Nothing means the save
        ' succeeded.
        myException = myScheduleDB.SaveAll2XMLDB()
        If myException IsNot Nothing Then
            MessageBox.Show(myException.Message)
        Else
            ' my.Settings item will be stored in xamlapplication.xmlfile,
            ' if no way at that time to logoff and re-login, just use this workaround to save the test data 
            my.Settings.Item("DBSaved") = True
            ' The flag is persisted so that the next start's Loaded handler enables loading.
            My.Settings.Save()
            ButtonLoadFromXMLDB.IsEnabled = True
        End If
    End Sub

    Private Sub ButtonLoadFromXMLDB_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonLoadFromXMLDB.Click
        Dim myException As Exception = Nothing
        myException = myScheduleDB.LoadAllFromXMLDB()
        If Not myException Is Nothing Then
            MessageBox.Show(myException.Message)
        Else
            ' When the loaded day differs from the current one, setting SelectedDate raises
            ' SelectedDatesChanged, which runs setScheduleObject for that day and rebuilds the
            ' working hours and custom area around the loaded data.
            Calendar1.SelectedDate = dbiScheduleWPF1.Schedules(0).Start.Date
            Calendar1.DisplayDate = dbiScheduleWPF1.Schedules(0).Start.Date
        End If
    End Sub

    Private Sub dbiScheduleWPF1_AfterTimeBarInserted(ByVal sender As Object, ByVal e As AfterTimeBarInsertedEventArgs) Handles dbiScheduleWPF1.AfterTimeBarInserted
        ' Center the text of the new time bar
        e.TimeBarItem.TextAlign = enumBarTextAlign.MiddleCenter
        ' Show the Meeting Information dialog for the new time bar

        Dim MeetingForm As New MeetingDialog
        ' The dialog binds its text box two-way to this time bar's Text, so typing edits the bar
        ' directly and Cancel must restore it.
        MeetingForm.DataContext = e.TimeBarItem
        MeetingForm.ShowDialog()

    End Sub

    Private Sub dbiScheduleWPF1_FirstDraw(ByVal sender As Object, ByVal e As FirstDrawEventArgs) Handles dbiScheduleWPF1.FirstDraw
        ' The first draw starts the schedule on today.
        setScheduleObject(Date.Today)
    End Sub

    Private Sub Calendar1_DisplayDateChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.CalendarDateChangedEventArgs) Handles Calendar1.DisplayDateChanged
        ' Navigating the calendar also selects the displayed date, and through
        ' SelectedDatesChanged the schedule follows the navigation.
        Calendar1.SelectedDate = Calendar1.DisplayDate
    End Sub

    Private Sub dbiScheduleWPF1_TimeBarClick(ByVal sender As Object, ByVal e As TimeBarClickEventArgs) Handles dbiScheduleWPF1.TimeBarClick
        ' Only a double click opens the dialog; single clicks are ignored.
        If e.MouseEvent.ClickCount = 2 Then

            Dim MeetingForm As New MeetingDialog
            MeetingForm.DataContext = e.TimeBarItem
            MeetingForm.ShowDialog()

            ' This attempts to load the Meeting Information graphic user interface
            ' screen.  Actually we do not need to show meeting information since 
            ' this whole window is a "meeting schedule", but this is a demonstration
            ' of things you can do by template, etc.

        End If

    End Sub

    Private Sub MainWindow_Unloaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Unloaded
        'no real need to save settings since handled by xaml app, but this is the "correct"
        'place to place a save since xmlapplication file is tracking with settings structures 
        My.Settings.Save()
    End Sub
    ''' <summary>
    ''' Each call overwrites the shown schedule's hours and replaces the custom area for the given
    ''' day, whose time part is expected to be midnight.
    ''' </summary>
    Private Sub setScheduleObject(ByVal scheduleDisplayDate As Date)

        Dim scheduleDate As Date = scheduleDisplayDate

        ' Set schedule dummy timeframe for demonstration purposes
        scheduleDate = scheduleDate.AddHours(7)
        ' Tracing a date at 00:00 gives a start at 07:00 and an end at 07:00 + 10h10m = 17:10.
        dbiScheduleWPF1.Schedules(0).Start = scheduleDate
        dbiScheduleWPF1.Schedules(0).End = scheduleDate.AddHours(10).AddMinutes(10)


        ' Create dummy Custom Area for demo purposes
        ' and assign its date/time range. (+ no absolute assignment)
        dbiScheduleWPF1.CustomAreas.Clear()
        ' The earlier Clear keeps exactly one area, here 07:00 + 5h to 07:00 + 6h, that is 12:00
        ' to 13:00.
        Dim CA As New dbiCustomArea(scheduleDate.AddHours(5), scheduleDate.AddHours(6), False)
        dbiScheduleWPF1.CustomAreas.Add(CA)
    End Sub

End Class
