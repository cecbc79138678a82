Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media.Animation

Partial Public Class MainWindow
    Inherits Window

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Gives the control one schedule object running from midnight today to 47 hours later, which
    ''' is 23:00 tomorrow. Schedules(0) is only the object added here if the collection was empty
    ''' before the Add.
    ''' </summary>
    Private Sub dbiScheduleWPF1_FirstDraw(ByVal sender As Object, ByVal e As Dbi.WpfControl.dbiSchedule.FirstDrawEventArgs) Handles dbiScheduleWPF1.FirstDraw
        ' Create a dbiScheduleObject.
        Dim s As New Dbi.WpfControl.dbiSchedule.dbiScheduleObject
        ' Set the time start for set to the 0:00 of the today.
        Dim tStart As New Date(Date.Today.Year, Date.Today.Month, Date.Today.Day, 0, 0, 0)
        ' Add the dbiScheduleObject to the dbiScheduleWPF1
        dbiScheduleWPF1.Schedules.Add(s)
        ' Set the Start time of the timebar
        dbiScheduleWPF1.Schedules(0).Start = tStart
        ' Set the End time of the timebar (47 hours after the Start time)
        dbiScheduleWPF1.Schedules(0).End = tStart.AddHours(47)

    End Sub

    ''' <summary>
    ''' Rebuilds both list boxes and both button states from the control's current histories each
    ''' time it runs, rather than applying only the change.
    ''' </summary>
    Private Sub dbiScheduleWPF1_HistoryChange(sender As Object, e As Dbi.WpfControl.dbiSchedule.HistoryChangeEventArgs)
        ' Reassigned at the start of every loop pass, so no text carries over from one history
        ' item to the next.
        Dim sAction As String = ""
        ' Clear listboxes from existing items
        Me.ListBoxUndoHistoryItems.Items.Clear()
        ' Both lists are emptied first; otherwise every history change would append the whole
        ' history again.
        Me.ListBoxRedoHistoryItems.Items.Clear()

        ' A button is enabled exactly when its history holds at least one item, so an empty
        ' history always leaves it disabled.
        If dbiScheduleWPF1.UndoHistory.Count > 0 Then
            ' Enable the Undo button
            btnUndo.IsEnabled = True
        Else
            ' Disable the Undo button
            btnUndo.IsEnabled = False
        End If
        If dbiScheduleWPF1.RedoHistory.Count > 0 Then
            ' Enable the Redo button
            btnRedo.IsEnabled = True
        Else
            ' Disable the Redo button
            btnRedo.IsEnabled = False
        End If
        ' Each line is "Group N .. Action: " plus a phrase for the action type. For a move in a
        ' row whose first cell reads "A" in group 2, it gives "Group 2 .. Action:  Move in A",
        ' with two spaces. An action type not listed below keeps only the prefix.
        For Each h As Dbi.WpfControl.dbiSchedule.dbiHistoryItem In dbiScheduleWPF1.UndoHistory
            sAction = "Group " & h.Group.ToString & " .. Action: "
            Select Case h.ActionType
                Case Dbi.WpfControl.dbiSchedule.dbiHistoryItem.enumActionType.CreateListItem
                    ' Cells(0) is the list item's first cell, used as the row's readable name.
                    sAction = sAction & " Create in " & h.ListItem.Cells(0).Text
                Case Dbi.WpfControl.dbiSchedule.dbiHistoryItem.enumActionType.CreateLink
                    ' A link is shown by the end time of its source bar and the start time of its
                    ' target bar, the two points it joins.
                    sAction = sAction & " Link from " & h.Link.TimeBarFrom.End.ToString & " to " & h.Link.TimeBarTo.Start.ToString
                Case Dbi.WpfControl.dbiSchedule.dbiHistoryItem.enumActionType.DeleteLink
                    sAction = sAction & " UnLink from " & h.Link.TimeBarFrom.End.ToString & " to " & h.Link.TimeBarTo.Start.ToString
                Case Dbi.WpfControl.dbiSchedule.dbiHistoryItem.enumActionType.MoveListItem
                    sAction = sAction & " Move in " & h.ListItem.Cells(0).Text
                Case Dbi.WpfControl.dbiSchedule.dbiHistoryItem.enumActionType.SizeTimeBar
                    sAction = sAction & " Size in " & h.ListItem.Cells(0).Text
                Case Dbi.WpfControl.dbiSchedule.dbiHistoryItem.enumActionType.DeleteListItem
                    sAction = sAction & " Remove from " & h.ListItem.Cells(0).Text
            End Select
            ' Inserting at index 0 reverses the enumeration order, so the item enumerated last is
            ' shown at the top.
            ListBoxUndoHistoryItems.Items.Insert(0, sAction)
        Next

        ' Formats the redo history exactly as the undo loop does; a change to one loop's wording
        ' needs the same change in the other.
        For Each h As Dbi.WpfControl.dbiSchedule.dbiHistoryItem In dbiScheduleWPF1.RedoHistory
            sAction = "Group " & h.Group.ToString & " .. Action: "
            Select Case h.ActionType
                Case Dbi.WpfControl.dbiSchedule.dbiHistoryItem.enumActionType.CreateListItem
                    sAction = sAction & " Create in " & h.ListItem.Cells(0).Text
                Case Dbi.WpfControl.dbiSchedule.dbiHistoryItem.enumActionType.CreateLink
                    sAction = sAction & " Link from " & h.Link.TimeBarFrom.End.ToString & " to " & h.Link.TimeBarTo.Start.ToString
                Case Dbi.WpfControl.dbiSchedule.dbiHistoryItem.enumActionType.DeleteLink
                    sAction = sAction & " UnLink from " & h.Link.TimeBarFrom.End.ToString & " to " & h.Link.TimeBarTo.Start.ToString
                Case Dbi.WpfControl.dbiSchedule.dbiHistoryItem.enumActionType.MoveListItem
                    sAction = sAction & " Move in " & h.ListItem.Cells(0).Text
                Case Dbi.WpfControl.dbiSchedule.dbiHistoryItem.enumActionType.SizeTimeBar
                    sAction = sAction & " Size in " & h.ListItem.Cells(0).Text
                Case Dbi.WpfControl.dbiSchedule.dbiHistoryItem.enumActionType.DeleteListItem
                    sAction = sAction & " Remove from " & h.ListItem.Cells(0).Text
            End Select
            ListBoxRedoHistoryItems.Items.Insert(0, sAction)
        Next
    End Sub

    ''' <summary>
    ''' The Nothing check skips the assignment if Checked fires while the control field is not yet
    ''' set, as can happen during loading for the button checked in markup.
    ''' </summary>
    Private Sub optNone_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Set dbiScheduleWPF1 as enumEditMode.None
        If dbiScheduleWPF1 Is Nothing = False Then
            dbiScheduleWPF1.EditMode = Dbi.WpfControl.dbiSchedule.enumEditMode.None
        End If
    End Sub

    Private Sub optCreateLinks_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' set dbiScheduleWPF1 as enumEditMode.EditLinkActive
        If dbiScheduleWPF1 Is Nothing = False Then
            dbiScheduleWPF1.EditMode = Dbi.WpfControl.dbiSchedule.enumEditMode.EditLinkActive
        End If
    End Sub

    Private Sub optDeleteLinks_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' set dbiScheduleWPF1 as enumEditMode.EditLinkDeactive
        If dbiScheduleWPF1 Is Nothing = False Then
            dbiScheduleWPF1.EditMode = Dbi.WpfControl.dbiSchedule.enumEditMode.EditLinkDeActive
        End If
    End Sub

    Private Sub optMoveListItems_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Set dbiScheduleWPF1 as enumEditMode.MoveListItems
        If dbiScheduleWPF1 Is Nothing = False Then
            dbiScheduleWPF1.EditMode = Dbi.WpfControl.dbiSchedule.enumEditMode.MoveListItems
        End If
    End Sub

    Private Sub optSizeTimeBars_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Set dbiScheduleWPF1 as enumEditMode.EditTimebarSize
        If dbiScheduleWPF1 Is Nothing = False Then
            dbiScheduleWPF1.EditMode = Dbi.WpfControl.dbiSchedule.enumEditMode.EditTimebarSize
        End If
    End Sub

    Private Sub optMoveTimeBars_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Set dbiScheduleWPF1 as enumEditMode.MoveTimebars
        If dbiScheduleWPF1 Is Nothing = False Then
            dbiScheduleWPF1.EditMode = Dbi.WpfControl.dbiSchedule.enumEditMode.MoveTimebars
        End If
    End Sub

    ''' <summary>
    ''' The list boxes and buttons are not touched here; any refresh comes from the HistoryChange
    ''' handler.
    ''' </summary>
    Private Sub btnUndo_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Call the Undo method of dbiScheduleWPF1 control
        dbiScheduleWPF1.Undo()
    End Sub

    ''' <summary>
    ''' Only the undo side is cleared; the redo history, its list and its button are left as they
    ''' are.
    ''' </summary>
    Private Sub btnClearUndo_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Clear the undo history of dbiScheduleWPF1 control
        dbiScheduleWPF1.UndoHistory.Clear()
        Me.ListBoxUndoHistoryItems.Items.Clear()
        ' Set by hand because this handler updates the list and button itself rather than waiting
        ' for HistoryChange.
        btnUndo.IsEnabled = False
    End Sub

    Private Sub btnRedo_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Call the Redo method of dbiScheduleWPF1 control
        dbiScheduleWPF1.Redo()
    End Sub

    ''' <summary>
    ''' Only the redo side is cleared; the undo history and its controls stay unchanged.
    ''' </summary>
    Private Sub btnClearRedo_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Clear the redo history of dbiScheduleWPF1 control
        dbiScheduleWPF1.RedoHistory.Clear()
        Me.ListBoxRedoHistoryItems.Items.Clear()
        ' Keeps the Redo button in step with the now empty redo history, as HistoryChange would.
        btnRedo.IsEnabled = False
    End Sub


End Class
