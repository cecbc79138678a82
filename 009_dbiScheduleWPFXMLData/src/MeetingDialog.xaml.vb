Imports System.Windows
Imports System.Windows.Controls
Imports Dbi.WpfControl.dbiSchedule

Partial Public Class MeetingDialog
    ''' <summary>
    ''' Holds the subject as it was when the dialog opened, because the binding writes every
    ''' keystroke into the time bar at once.
    ''' </summary>
    Private _myStartingTextValue As String = ""

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles OKButton.Click
        ' A subject made only of blanks counts as empty and keeps the dialog open.
        If TextBoxMeetingSubject.Text.Trim.Length = 0 Then
            MessageBox.Show("Please enter a meeting subject ...", "Data Validation Error", MessageBoxButton.OK)
        Else
            DialogResult = True
        End If
    End Sub

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CancelButton.Click
        ' DataContext must be a dbiTimeBarItem, or DirectCast throws.
        Dim TimeBar As dbiTimeBarItem = DirectCast(DataContext, dbiTimeBarItem)
        TimeBar.Text = _myStartingTextValue
        DialogResult = False
    End Sub

    Private Sub TextBoxMeetingSubject_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TextBoxMeetingSubject.Loaded
        Dim TimeBar As dbiTimeBarItem = DirectCast(DataContext, dbiTimeBarItem)
        ' This runs on Loaded, after the binding has filled the text box, so the value captured is
        ' the bar's original text.
        _myStartingTextValue = TextBoxMeetingSubject.Text
        LabelMeetingTimes.Content = "From " + TimeBar.Start.ToShortTimeString + " to " + TimeBar.End.ToShortTimeString
        TextBoxMeetingSubject.Focus()
    End Sub
End Class
