Imports System.Windows
Imports System.Windows.Controls
Imports Dbi.WpfControl.dbiSchedule

''' <summary>
''' Interaction logic for MainWindow.xaml
''' </summary>
Partial Public Class MainWindow
    Inherits Window

    Public Sub New()
        InitializeComponent()
    End Sub


    ''' <summary>
    ''' Runs after the control adds a new bar, and opens the editor for that bar modally.
    ''' </summary>
    Private Sub dbiScheduleWPF1_AfterTimeBarInserted(ByVal sender As Object, ByVal e As Dbi.WpfControl.dbiSchedule.AfterTimeBarInsertedEventArgs) Handles dbiScheduleWPF1.AfterTimeBarInserted
        ' Leaves a 10-unit gap inside the row, so a 30-high row gives a 20-high bar.
        e.TimeBarItem.Height = dbiScheduleWPF1.ListItemHeight - 10
        Dim dialog As New TimeBarDialog
        ' The new bar becomes the dialog's binding source.
        dialog.DataContext = e.TimeBarItem
        ' Only this path hands over the owning row, while the click path below leaves it unset.
        dialog.TimeBarListItem = e.ListItem
        dialog.ShowDialog()
    End Sub

    ''' <summary>
    ''' Builds all demo content once, when the control first draws.
    ''' </summary>
    Private Sub dbiScheduleWPF1_FirstDraw(ByVal sender As Object, ByVal e As Dbi.WpfControl.dbiSchedule.FirstDrawEventArgs) Handles dbiScheduleWPF1.FirstDraw
        ' insert demo schedulelength with rulerdivision and 1 (interne) schedule fix auf Zeitart = Stunde
        Dim Obj As New dbiScheduleObject
        ' Midnight today anchors the view and both sample bars.
        Dim viewStart As DateTime = New Date(Date.Today.Year, Date.Today.Month, Date.Today.Day, 0, 0, 0)
        Obj.Start = viewStart
        ' Midnight plus 30 hours ends the view at 06:00 the next day.
        Obj.End = viewStart.AddHours(30)
        Obj.RulerDivisions = 4
        Obj.TimeType = enumTimeType.Hour
        dbiScheduleWPF1.TimeDistance = 120
        dbiScheduleWPF1.Schedules.Add(Obj)

        ' insert demo resources
        For i As Integer = 1 To 20
            Dim item As New dbiListItem("Resource - " & i.ToString())
            dbiScheduleWPF1.Items.Add(item)
        Next

        ' insert demo time bar activities
        Dim TimeBarItem As New dbiTimeBarItem(viewStart.AddMinutes(90), viewStart.AddMinutes(210), "Activity 1")
        ' Activity 1 runs 01:30–03:30 and Activity 2 runs 02:40–04:30, so they overlap in time but
        ' sit on different rows.
        dbiScheduleWPF1.Items(3).TimeBars.Add(TimeBarItem)
        TimeBarItem = New dbiTimeBarItem(viewStart.AddMinutes(160), viewStart.AddMinutes(270), "Activity 2")
        dbiScheduleWPF1.Items(6).TimeBars.Add(TimeBarItem)
    End Sub

    Private Sub dbiScheduleWPF1_TimeBarClick(ByVal sender As Object, ByVal e As Dbi.WpfControl.dbiSchedule.TimeBarClickEventArgs) Handles dbiScheduleWPF1.TimeBarClick
        ' Single clicks and other buttons do nothing, so only a left double-click opens the
        ' editor.
        If (e.Button = Windows.Input.MouseButton.Left And e.MouseEvent.ClickCount = 2) Then

            Dim dialog As New TimeBarDialog
            dialog.DataContext = e.TimeBarItem
            dialog.ShowDialog()
        End If

    End Sub
End Class
