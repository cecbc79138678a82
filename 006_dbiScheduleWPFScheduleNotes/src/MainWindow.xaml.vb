Option Strict On
Option Explicit On
Imports System.Windows
Imports System.Windows.Input
Imports Dbi.WpfControl.dbiSchedule
Imports System.Windows.Controls
Imports System.Windows.Media.Media3D

Partial Public Class MainWindow
    Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Holds the menu declared in XAML. MouseMove takes the menu off the control outside the grid
    ''' area and uses this field to put it back.
    ''' </summary>
    Private scheduleContextMenu As Controls.ContextMenu
    ''' <summary>
    ''' Filled in FirstDraw by menu position, so that MouseMove can show or hide each entry.
    ''' Positions 0, 1 and 2 must match the Edit, Delete, New order in the XAML.
    ''' </summary>
    Private editNoteMenuItem As Controls.MenuItem
    Private deleteNoteMenuItem As Controls.MenuItem
    Private newNoteMenuItem As Controls.MenuItem
    ''' <summary>
    ''' ContextMenu_Opened and ContextMenu_Closed set this flag. While it is True, MouseMove stops
    ''' refreshing the row, the time and the menu entries, so menu commands act on the spot where
    ''' the menu was opened.
    ''' </summary>
    Private contextMenuOpen As Boolean = False
    ''' <summary>
    ''' The time at the pointer, updated by MouseMove. NewNote_Click uses it as the time of the new
    ''' note.
    ''' </summary>
    Private DateTimeUnderMouse As Date
    ''' <summary>
    ''' The row under the pointer, or Nothing when the pointer is not over a row. NewNote_Click adds
    ''' its note to this row.
    ''' </summary>
    Private ItemUnderMouse As dbiListItem


    ''' <summary>
    ''' Builds all demo data when the control first draws: the rows, one schedule, notes and time
    ''' bars. Rows must be added before GenerateNoteData and AddTimeBars run, because both index
    ''' into Items(floor).Items(room).
    ''' </summary>
    Private Sub dbiScheduleWPF1_FirstDraw(ByVal sender As System.Object, ByVal e As Dbi.WpfControl.dbiSchedule.FirstDrawEventArgs)
        Dim dtStart As Date

        For z As Integer = 1 To 3
            Dim listItem As New dbiListItem("Floor : " & z.ToString)
            listItem.Header = True
            listItem.ExpandAll()
            ' i runs from 1 to 5, giving the labels "Room  : 101" to "Room  : 105". The same five
            ' labels repeat on every floor.
            For i As Integer = 1 To 5
                listItem.Items.Add(New dbiListItem("Room  : " & (100 + i).ToString))
            Next
            Me.dbiScheduleWPF1.Items.Add(listItem)
        Next

        dtStart = New Date(Date.Today.Year, Date.Today.Month, Date.Today.Day, 0, 0, 0)
        Dim s As New dbiScheduleObject
        dbiScheduleWPF1.Schedules.Add(s)

        ' The schedule spans 9:00 to 23:00 today, a 14-hour window.
        dbiScheduleWPF1.Schedules(0).Start = dtStart.AddHours(9)
        dbiScheduleWPF1.Schedules(0).End = dtStart.AddHours(23)
        
        'Generate note data
        GenerateNoteData()

        ' These casts pick items by position, so reordering the XAML menu would hand the
        ' visibility logic the wrong entries.
        editNoteMenuItem = CType(dbiScheduleWPF1.ContextMenu.Items(0), Controls.MenuItem)
        deleteNoteMenuItem = CType(dbiScheduleWPF1.ContextMenu.Items(1), Controls.MenuItem)
        newNoteMenuItem = CType(dbiScheduleWPF1.ContextMenu.Items(2), Controls.MenuItem)
        scheduleContextMenu = dbiScheduleWPF1.ContextMenu

        ' ListWidth also feeds the pointer-to-time conversion in MouseMove.
        dbiScheduleWPF1.ListWidth = 60
        dbiScheduleWPF1.TimeDistance = 120
        dbiScheduleWPF1.ItemHeightOffset = 10
        dbiScheduleWPF1.Schedules(0).RulerDivisions = 4
        dbiScheduleWPF1.Schedules(0).DisplayTimeLines = True
        dbiScheduleWPF1.Schedules(0).RulerTextOffset = New Point(0, -2)

        ' Passes the 9:00 start, so the hour offsets in AddTimeBars count from 9:00 rather than
        ' from midnight.
        AddTimeBars(dbiScheduleWPF1.Schedules(0).Start)

    End Sub

    ''' <summary>
    ''' Adds meeting bars at fixed offsets from dtStart to rooms picked by zero-based index, so
    ''' Items(0).Items(1) is "Room  : 102" on "Floor : 1" and gets three bars. The three floors with
    ''' five rooms each from FirstDraw must already exist.
    ''' </summary>
    Public Sub AddTimeBars(ByVal dtStart As Date)

        Dim tb As dbiTimeBarItem

        ' With dtStart at 9:00, this bar runs from 10:00 to 13:00.
        tb = New dbiTimeBarItem(dtStart.AddHours(1), dtStart.AddHours(4))
        ' vbCrLf, a carriage return plus line feed, splits the bar text onto two lines.
        tb.Text = "C. Donaldson" & vbCrLf & "Weekly Account Management Meeting"
        Me.dbiScheduleWPF1.Items(0).Items(0).TimeBars.Add(tb)

        tb = New dbiTimeBarItem(dtStart.AddHours(1), dtStart.AddHours(2).AddMinutes(30))
        tb.Text = "K. McDonalds" & vbCrLf & "Weekly Management Meeting"
        Me.dbiScheduleWPF1.Items(0).Items(1).TimeBars.Add(tb)

        tb = New dbiTimeBarItem(dtStart.AddHours(3), dtStart.AddHours(5))
        tb.Text = "B.Smith" & vbCrLf & "rWeekly Production Meeting"
        Me.dbiScheduleWPF1.Items(0).Items(1).TimeBars.Add(tb)

        tb = New dbiTimeBarItem(dtStart.AddHours(6), dtStart.AddHours(9))
        tb.Text = "L. Whitney" & vbCrLf & "Weekly Management Meeting"
        Me.dbiScheduleWPF1.Items(0).Items(1).TimeBars.Add(tb)

        tb = New dbiTimeBarItem(dtStart.AddHours(1), dtStart.AddHours(9))
        tb.Text = "D. Jackson" & vbCrLf & "Charity Committee Management Meeting"
        Me.dbiScheduleWPF1.Items(0).Items(2).TimeBars.Add(tb)

        tb = New dbiTimeBarItem(dtStart.AddHours(2), dtStart.AddHours(4))
        tb.Text = "S. Thomas" & vbCrLf & "Weekly Management Meeting"
        Me.dbiScheduleWPF1.Items(0).Items(4).TimeBars.Add(tb)

        tb = New dbiTimeBarItem(dtStart.AddHours(5), dtStart.AddHours(8))
        tb.Text = "P. Peters" & vbCrLf & "TQM Planning Session"
        Me.dbiScheduleWPF1.Items(1).Items(0).TimeBars.Add(tb)

        tb = New dbiTimeBarItem(dtStart.AddHours(2), dtStart.AddHours(4))
        tb.Text = "K. Williams" & vbCrLf & "RFA Planning Session"
        Me.dbiScheduleWPF1.Items(1).Items(1).TimeBars.Add(tb)

        tb = New dbiTimeBarItem(dtStart.AddHours(1).AddMinutes(30), dtStart.AddHours(3).AddMinutes(30))
        tb.Text = "G. Johnson" & vbCrLf & "Delta Planning Meeting"
        Me.dbiScheduleWPF1.Items(1).Items(3).TimeBars.Add(tb)

        tb = New dbiTimeBarItem(dtStart.AddHours(5), dtStart.AddHours(8).AddMinutes(30))
        tb.Text = "F. Miller" & vbCrLf & "DK Story Meeting"
        Me.dbiScheduleWPF1.Items(1).Items(4).TimeBars.Add(tb)

        tb = New dbiTimeBarItem(dtStart.AddHours(1).AddMinutes(30), dtStart.AddHours(8).AddMinutes(15))
        tb.Text = "J. Hansen" & vbCrLf & "SUPTA Accounting Review Meeting"
        Me.dbiScheduleWPF1.Items(2).Items(0).TimeBars.Add(tb)

        tb = New dbiTimeBarItem(dtStart.AddHours(3).AddMinutes(30), dtStart.AddHours(5))
        tb.Text = "B. Matheson" & vbCrLf & "Project Virdi Meeting"
        Me.dbiScheduleWPF1.Items(2).Items(1).TimeBars.Add(tb)

        tb = New dbiTimeBarItem(dtStart.AddHours(4), dtStart.AddHours(6))
        tb.Text = "B. Matheson" & vbCrLf & "Pit Strategy Review"
        Me.dbiScheduleWPF1.Items(2).Items(2).TimeBars.Add(tb)

        tb = New dbiTimeBarItem(dtStart.AddHours(2), dtStart.AddHours(4).AddMinutes(30))
        tb.Text = "G. Goodson" & vbCrLf & "Pier Review Meeting"
        Me.dbiScheduleWPF1.Items(2).Items(4).TimeBars.Add(tb)

    End Sub

    ''' <summary>
    ''' Unlike the time bars, note times here are offsets from midnight. AddHours(14) is therefore
    ''' 2:00 PM and AddHours(8).AddMinutes(30) is 8:30 AM, before the 9:00 schedule start.
    ''' </summary>
    Public Sub GenerateNoteData()
        ' add notes
        Dim n As dbiScheduleNote
        Dim dtStart = New Date(Date.Today.Year, Date.Today.Month, Date.Today.Day, 0, 0, 0)

        n = New dbiScheduleNote()
        n.NoteTime = dtStart.AddHours(8).AddMinutes(30)
        n.ImageIndex = 2
        n.Locked = True
        n.ImageAlignment = enumImageAlignment.Left
        n.Text = "Room 103 is being held in reserve for the TQM initiative." & vbCrLf & vbCrLf & _
                        "Scheduled meetings are subject to change based upon the TQM Committee's requirements." & vbCrLf & vbCrLf & _
                        "For more information contact D. Marshall at ext. 716."
        ' Items(0).Items(2) is the third room of the first floor, labelled "Room  : 103", which
        ' matches the note text.
        Me.dbiScheduleWPF1.Items(0).Items(2).Notes.Add(n)

        n = New dbiScheduleNote()
        n.NoteTime = dtStart.AddHours(14)
        n.ImageIndex = 0
        n.Locked = False
        n.Text = "The carpet is scheduled for cleaning starting at 2:00 pm."
        ' Items(0).Items(4) is "Room  : 105" on "Floor : 1".
        Me.dbiScheduleWPF1.Items(0).Items(4).Notes.Add(n)

        n = New dbiScheduleNote()
        n.NoteTime = dtStart.AddHours(12)
        n.ImageIndex = 0
        n.Locked = False
        n.Text = "The Laptop Projector will be gone from the room from Noon to 1:00 PM."
        Me.dbiScheduleWPF1.Items(1).Items(0).Notes.Add(n)

        n = New dbiScheduleNote()
        n.NoteTime = dtStart.AddHours(8).AddMinutes(17)
        n.ImageIndex = 3
        n.Locked = True
        n.ImageAlignment = enumImageAlignment.Left
        n.Text = "The podium is no longer available for this room.  " & vbCrLf & vbCrLf & _
                         "Please note that formal meetings are not recommended."
        Me.dbiScheduleWPF1.Items(1).Items(2).Notes.Add(n)

        n = New dbiScheduleNote()
        n.NoteTime = dtStart.AddHours(8).AddMinutes(14)
        n.ImageIndex = 1
        n.Locked = True
        n.ImageAlignment = enumImageAlignment.Left
        n.Text = "Please Note:  The meeting room requires level three clearance." & vbCrLf & vbCrLf & _
                         "At least one attendee must have level three clearance to gain access to the room."
        Me.dbiScheduleWPF1.Items(1).Items(4).Notes.Add(n)

    End Sub

    ''' <summary>
    ''' ScheduleAreaAt sorts the pointer into an area. Over the grid, the menu is reattached and,
    ''' unless it is open, the row, time and menu entries are refreshed. Elsewhere the menu is taken
    ''' off, so right-clicking the list or ruler shows nothing.
    ''' </summary>
    Private Sub dbiScheduleWPF1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles dbiScheduleWPF1.MouseMove
        Dim sa As enumScheduleArea = dbiScheduleWPF1.ScheduleAreaAt(e.GetPosition(dbiScheduleWPF1))
        If sa = enumScheduleArea.ScheduleGrid Then
            dbiScheduleWPF1.ContextMenu = scheduleContextMenu
            If contextMenuOpen = False Then
                Me.ItemUnderMouse = dbiScheduleWPF1.ListItemAt(e.GetPosition(dbiScheduleWPF1))
                ' DateTimeAt takes an X offset along the timeline, so the list width and splitter
                ' are subtracted first. For example, pointer X 300 with ListWidth 60 gives 240
                ' minus the splitter width. CType to Int32 rounds to the nearest whole number.
                Me.DateTimeUnderMouse = dbiScheduleWPF1.DateTimeAt(CType(e.GetPosition(dbiScheduleWPF1).X - dbiScheduleWPF1.ListWidth - dbiScheduleWPF1.SplitterBarWidth, Int32))

                Dim myNotes As List(Of dbiScheduleNote) = dbiScheduleWPF1.NotesAt(e.GetPosition(dbiScheduleWPF1))
                Me.TextBox1.Text = Me.DateTimeUnderMouse.ToString
                ' A note takes precedence: Edit and Delete show and New hides. With no note, on a
                ' time bar or not, only New can show, and only over a row.
                If myNotes.Count > 0 Then
                    editNoteMenuItem.Visibility = System.Windows.Visibility.Visible
                    deleteNoteMenuItem.Visibility = System.Windows.Visibility.Visible
                    newNoteMenuItem.Visibility = System.Windows.Visibility.Collapsed
                Else
                    editNoteMenuItem.Visibility = System.Windows.Visibility.Collapsed
                    deleteNoteMenuItem.Visibility = System.Windows.Visibility.Collapsed
                    If ItemUnderMouse IsNot Nothing Then
                        newNoteMenuItem.Visibility = System.Windows.Visibility.Visible
                    Else
                        newNoteMenuItem.Visibility = System.Windows.Visibility.Collapsed
                    End If
                End If
            End If
        Else
            ' The menu is removed only while it is not showing, so an open menu stays attached.
            If dbiScheduleWPF1.ContextMenu IsNot Nothing Then
                If dbiScheduleWPF1.ContextMenu.IsVisible = False Then
                    dbiScheduleWPF1.ContextMenu = Nothing
                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' A right-click stores the note on the menu Tag and the note's row on the note's Tag, which
    ''' the Edit and Delete handlers read later. A double-click opens a modeless NoteWindow bound to
    ''' the note.
    ''' </summary>
    Private Sub dbiScheduleWPF1_NoteClick(ByVal sender As Object, ByVal e As Dbi.WpfControl.dbiSchedule.NoteClickEventArgs) Handles dbiScheduleWPF1.NoteClick
        Dim n As NoteWindow
        If e.Button = System.Windows.Input.MouseButton.Right Then
            e.ScheduleNote.Tag = e.ListItem
            dbiScheduleWPF1.ContextMenu.Tag = e.ScheduleNote
        End If
        If e.MouseEvent.ClickCount = 2 Then
            'bring up the note window for the clicked note
            n = New NoteWindow()
            n.WindowStartupLocation = WindowStartupLocation.CenterOwner
            n.DataContext = e.ScheduleNote
            ' Show does not block, unlike the ShowDialog calls in the Edit and New handlers.
            n.Show()
        End If
    End Sub
    ''' <summary>
    ''' Binds a modal NoteWindow to the note that NoteClick stored on the menu Tag.
    ''' </summary>
    Private Sub EditNote_Click(sender As Object, e As RoutedEventArgs)
        Dim n As NoteWindow
        Dim sn As dbiScheduleNote = CType(dbiScheduleWPF1.ContextMenu.Tag, dbiScheduleNote)
        n = New NoteWindow()
        n.DataContext = sn
        n.ShowDialog()
    End Sub
    ''' <summary>
    ''' Follows the Tag chain from menu to note to row, and removes the note from that row only when
    ''' the user answers OK. Cancel leaves the note in place.
    ''' </summary>
    Public Sub DeleteNote_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim item As dbiListItem
        Dim n As dbiScheduleNote = CType(dbiScheduleWPF1.ContextMenu.Tag, dbiScheduleNote)
        item = CType(n.Tag, dbiListItem)
        If MessageBox.Show("Are you sure you want to delete the Note?", "Delete Note", MessageBoxButton.OKCancel) = Windows.MessageBoxResult.OK Then
            item.Notes.Remove(n)
        End If
    End Sub

    ''' <summary>
    ''' Creates a note with empty text at the time captured when the menu opened. The flag set in
    ''' ContextMenu_Opened keeps DateTimeUnderMouse and ItemUnderMouse frozen until this runs.
    ''' </summary>
    Private Sub NewNote_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim n As New NoteWindow()
        Dim sn = New dbiScheduleNote("", DateTimeUnderMouse)
        sn.ImageIndex = 4
        n.DataContext = sn
        ' The note is added to the row before the dialog opens.
        Me.ItemUnderMouse.Notes.Add(sn)
        n.ParentItem = Me.ItemUnderMouse
        n.ShowDialog()
    End Sub
    ''' <summary>
    ''' Opened and Closed toggle the flag that freezes MouseMove's captured row and time while the
    ''' menu is showing.
    ''' </summary>
    Public Sub ContextMenu_Opened(sender As Object, e As RoutedEventArgs)
        contextMenuOpen = True
    End Sub
    Public Sub ContextMenu_Closed(sender As Object, e As RoutedEventArgs)
        contextMenuOpen = False
    End Sub


End Class
