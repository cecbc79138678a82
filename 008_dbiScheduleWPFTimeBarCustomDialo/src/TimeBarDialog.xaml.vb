Imports Dbi.WpfControl.dbiSchedule

Partial Public Class TimeBarDialog
    Inherits Window

    ''' <summary>
    ''' When the caller sets this, Cancel removes the bar from this item's TimeBars list instead of
    ''' restoring its values; when it is Nothing, Cancel writes the saved values below back onto the
    ''' bar.
    ''' </summary>
    Public TimeBarListItem As Dbi.WpfControl.dbiSchedule.dbiListItem = Nothing
    Private _OriginalStart As DateTime
    Private _OriginalEnd As DateTime
    Private _OriginalPercentValue As Integer
    Private _OriginalPercentHeight As Integer
    Private _OriginalText As String
    Private _OriginalTextAlignment As Integer
    Private _OriginalHeight As Integer
    Private _OriginalVOffset As Integer
    Private _OriginalLocked As Boolean


    ''' <summary>
    ''' Edits are written to the bar while the dialog is open (two-way bindings plus the alignment
    ''' handler), so OK only needs to close the dialog with a True result.
    ''' </summary>
    Private Sub OKButton_Click(sender As Object, e As RoutedEventArgs) Handles OKButton.Click
        Me.DialogResult = True
    End Sub

    Private Sub CancelButton_Click(sender As Object, e As RoutedEventArgs) Handles CancelButton.Click
        Me.DialogResult = False
        If TimeBarListItem IsNot Nothing Then
            ' The bar being removed is the DataContext, cast to dbiTimeBarItem; none of the saved
            ' values are used on this path.
            TimeBarListItem.TimeBars.Remove(DirectCast(DataContext, dbiTimeBarItem))
        Else
            ' DataContext is typed Object, so these assignments are late-bound and rely on it
            ' exposing these members; each one undoes an edit already pushed into the bar.
            DataContext.End = _OriginalEnd
            DataContext.Height = _OriginalHeight
            DataContext.Locked = _OriginalLocked
            DataContext.PercentHeight = _OriginalPercentHeight
            DataContext.PercentValue = _OriginalPercentValue
            DataContext.Start = _OriginalStart
            DataContext.Text = _OriginalText
            DataContext.TextAlign = _OriginalTextAlignment
            DataContext.VerticalOffset = _OriginalVOffset
        End If

    End Sub

    Private Sub ComboBoxTextAlignment_Loaded(sender As Object, e As RoutedEventArgs) Handles ComboBoxTextAlignment.Loaded
        ' The original index is saved before SelectedIndex is set, because setting it raises
        ' SelectionChanged, which writes TextAlign back to the bar.
        _OriginalTextAlignment = DataContext.TextAlign
        ComboBoxTextAlignment.SelectedIndex = _OriginalTextAlignment
    End Sub

    Private Sub TextBox1_Loaded(sender As Object, e As RoutedEventArgs) Handles TextBox1.Loaded
        ' Each control's Loaded handler saves the value its binding has already loaded from the
        ' bar, so Cancel has a snapshot to restore.
        _OriginalText = TextBox1.Text

    End Sub

    Private Sub TimeBarHeight_Loaded(sender As Object, e As RoutedEventArgs) Handles TimeBarHeight.Loaded
        _OriginalHeight = TimeBarHeight.Value

    End Sub

    Private Sub TimeBarLocked_Loaded(sender As Object, e As RoutedEventArgs) Handles TimeBarLocked.Loaded
        _OriginalLocked = TimeBarLocked.IsChecked

    End Sub

    Private Sub TimeBarPercentHeight_Loaded(sender As Object, e As RoutedEventArgs) Handles TimeBarPercentHeight.Loaded
        _OriginalPercentHeight = TimeBarPercentHeight.Value

    End Sub

    Private Sub TimeBarPercentValue_Loaded(sender As Object, e As RoutedEventArgs) Handles TimeBarPercentValue.Loaded
        _OriginalPercentValue = TimeBarPercentValue.Value

    End Sub

    Private Sub TimeBarVOffset_Loaded(sender As Object, e As RoutedEventArgs) Handles TimeBarVOffset.Loaded
        _OriginalVOffset = TimeBarVOffset.Value

    End Sub

    Private Sub UCDateAndTime1_Loaded(sender As Object, e As RoutedEventArgs) Handles UCDateAndTime1.Loaded
        _OriginalStart = UCDateAndTime1.DateTimeValue

    End Sub

    Private Sub UCDateAndTime2_Loaded(sender As Object, e As RoutedEventArgs) Handles UCDateAndTime2.Loaded
        _OriginalEnd = UCDateAndTime2.DateTimeValue

    End Sub

    Private Sub ComboBoxTextAlignment_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBoxTextAlignment.SelectionChanged
        ' Alignment has no binding, so the selected index (0 Left through 5 Stretch) is pushed to
        ' the bar at once.
        DataContext.TextAlign = ComboBoxTextAlignment.SelectedIndex
    End Sub

    Private Sub TimeBarDialog_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Start and End are read straight from the bar; DirectCast throws InvalidCastException if
        ' DataContext is not a dbiTimeBarItem.
        Dim obj As Dbi.WpfControl.dbiSchedule.dbiTimeBarItem = DirectCast(DataContext, Dbi.WpfControl.dbiSchedule.dbiTimeBarItem)
        _OriginalStart = obj.Start
        _OriginalEnd = obj.End
    End Sub
End Class
