''' <summary>
''' Shows one dbiScheduleNote, its DataContext, and edits its text through a two-way binding. It
''' closes with Close rather than DialogResult, because a double-click shows it modeless.
''' </summary>
Partial Public Class NoteWindow
    ''' <summary>
    ''' Set by the caller only for a new note; Cancel then removes the note from this item's Notes
    ''' instead of restoring its text.
    ''' </summary>
    Public ParentItem As Dbi.WpfControl.dbiSchedule.dbiListItem = Nothing
    ''' <summary>
    ''' The note's text as it was when the window loaded, since the binding writes every keystroke
    ''' into the note at once.
    ''' </summary>
    Private _OriginalText As String = ""

    Private Sub NoteWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        _OriginalText = DirectCast(DataContext, Dbi.WpfControl.dbiSchedule.dbiScheduleNote).Text
    End Sub

    Private Sub OKButton_Click(sender As Object, e As RoutedEventArgs) Handles OKButton.Click
        Close()
    End Sub

    Private Sub CancelButton_Click(sender As Object, e As RoutedEventArgs) Handles CancelButton.Click
        Dim note As Dbi.WpfControl.dbiSchedule.dbiScheduleNote = DirectCast(DataContext, Dbi.WpfControl.dbiSchedule.dbiScheduleNote)
        If ParentItem IsNot Nothing Then
            ParentItem.Notes.Remove(note)
        Else
            note.Text = _OriginalText
        End If
        Close()
    End Sub
End Class
