Option Explicit On
Option Strict Off


Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls

Public Class zalvevikDateTimePicker

    ''' <summary>
    ''' Holds the last value the setter or the Loaded handler saw, so the setter can tell a real
    ''' change from a repeat assignment.
    ''' </summary>
    Private _DateTimeValue As Date
    Private _DayTimeStartMinutes As Integer
    Private _DayTimeEndMinutes As Integer
    ''' <summary>
    ''' Time of day as minutes after midnight; it is matched against each time item's Tag to choose
    ''' the list entry.
    ''' </summary>
    Private _SelectedTime As Integer = 0
    Private _SelectedDate As Date
    Private _TimeIncrement As Integer
    Private _DateMinimum As Date
    Private _DateMaximum As Date
    ''' <summary>
    ''' Starts True, so the change event and setDateTimeValue stay silent until Loaded reads the
    ''' real design-mode flag.
    ''' </summary>
    Private _InDesignMode As Boolean = True

    Public Event PropertyChanged As PropertyChangedEventHandler
    Public Event DateTimeValueChanged(sender As Object, e As System.EventArgs)

    ''' <summary>
    ''' These hold the registered DependencyProperty objects; ControlPropertyChanged tells them
    ''' apart by reference with Is.
    ''' </summary>
    Public Shared DateTimeValueProperty As Object
    Public Shared DayTimeStartMinutesProperty As Object
    Public Shared DayTimeEndMinutesProperty As Object
    Public Shared TimeIncrementProperty As Object
    Public Shared DateMinimumProperty As Object
    Public Shared DateMaximumProperty As Object

    Shared Sub New()
        ' The default is computed once, when the shared constructor runs: midnight of that day,
        ' not of the day each instance is created.
        DateTimeValueProperty = DependencyProperty.Register("DateTimeValue", GetType(Date), GetType(zalvevikDateTimePicker), New PropertyMetadata(Date.Now.Date.AddMinutes(0), New PropertyChangedCallback(AddressOf ControlPropertyChanged)))
        DayTimeStartMinutesProperty = DependencyProperty.Register("DayTimeStartMinutes", GetType(Integer), GetType(zalvevikDateTimePicker), New PropertyMetadata(0, New PropertyChangedCallback(AddressOf ControlPropertyChanged)))
        ' 1440 minutes is the next midnight, and the list loop is inclusive, so with start 0 and
        ' increment 60 the list has 25 entries, 0, 60, and so on up to 1440.
        DayTimeEndMinutesProperty = DependencyProperty.Register("DayTimeEndMinutes", GetType(Integer), GetType(zalvevikDateTimePicker), New PropertyMetadata(24 * 60, New PropertyChangedCallback(AddressOf ControlPropertyChanged)))
        TimeIncrementProperty = DependencyProperty.Register("TimeIncrement", GetType(Integer), GetType(zalvevikDateTimePicker), New PropertyMetadata(60, New PropertyChangedCallback(AddressOf ControlPropertyChanged)))
        DateMinimumProperty = DependencyProperty.Register("DateMinimum", GetType(Date), GetType(zalvevikDateTimePicker), New PropertyMetadata(New Date(1900, 1, 1), New PropertyChangedCallback(AddressOf ControlPropertyChanged)))
        DateMaximumProperty = DependencyProperty.Register("DateMaximum", GetType(Date), GetType(zalvevikDateTimePicker), New PropertyMetadata(Date.MaxValue.Date, New PropertyChangedCallback(AddressOf ControlPropertyChanged)))
    End Sub


    Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' A change made through SetValue or a binding skips these CLR setters and reaches only
    ''' ControlPropertyChanged, which after Loaded hands it on to the setter; a new DateTimeValue
    ''' is read again as Loaded reads it, so the date picker and the time list follow.
    ''' </summary>
    Public Property DateTimeValue() As Date
        Get
            Return GetValue(DateTimeValueProperty)
        End Get
        Set(ByVal value As Date)
            ' The comparison uses the backing field, not GetValue, so the event fires only when
            ' the value differs from the last one set here or read at Loaded.
            If Me._DateTimeValue <> value Then
                Me._DateTimeValue = value
                SetValue(DateTimeValueProperty, value)

                If Me._InDesignMode = False Then RaiseEvent DateTimeValueChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Public Property DayTimeStartMinutes() As Integer
        Get
            Return GetValue(DayTimeStartMinutesProperty)
        End Get
        Set(ByVal value As Integer)
            If Me._DayTimeStartMinutes <> value Then
                Me._DayTimeStartMinutes = value
                SetValue(DayTimeStartMinutesProperty, value)
                Call buildTimePicker()
            End If
        End Set
    End Property

    Public Property DayTimeEndMinutes() As Integer
        Get
            Return GetValue(DayTimeEndMinutesProperty)
        End Get
        Set(ByVal value As Integer)
            If Me._DayTimeEndMinutes <> value Then
                Me._DayTimeEndMinutes = value
                SetValue(DayTimeEndMinutesProperty, value)
                Call buildTimePicker()
            End If
        End Set
    End Property

    Public Property TimeIncrement() As Integer
        Get
            Return GetValue(TimeIncrementProperty)
        End Get
        Set(ByVal value As Integer)
            If Me._TimeIncrement <> value Then
                Me._TimeIncrement = value
                SetValue(TimeIncrementProperty, value)
                Call buildTimePicker()
            End If
        End Set
    End Property

    Public Property DateMinimum() As Date
        Get
            Return GetValue(DateMinimumProperty)
        End Get
        Set(ByVal value As Date)
            SetValue(DateMinimumProperty, value)

            ' SetValue always runs, but the calendar's display range changes only when the value
            ' differs. The new minimum does not rebuild the time list, even though that list takes
            ' its base date from DateMinimum.
            If Me._DateMinimum <> value Then
                Me._DateMinimum = value
                Me.DatePickerDate.DisplayDateStart = Me._DateMinimum
            End If
        End Set
    End Property

    Public Property DateMaximum() As Date
        Get
            Return GetValue(DateMaximumProperty)
        End Get
        Set(ByVal value As Date)
            SetValue(DateMaximumProperty, value)

            If Me._DateMaximum <> value Then
                Me._DateMaximum = value
                Me.DatePickerDate.DisplayDateEnd = Me._DateMaximum
            End If
        End Set
    End Property

    Protected Sub NotifyPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    ''' <summary>
    ''' The cast from DependencyObject is implicit, which Option Strict Off allows; d is always this
    ''' control, since only this type registers the callback.
    ''' </summary>
    Private Shared Sub ControlPropertyChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim _DateTimePicker As zalvevikDateTimePicker = d

        ' After Loaded, a change from outside the setters goes on to them, and a new DateTimeValue to
        ' Loaded's reading; a change the setters made finds its backing field equal and stops here.
        If _DateTimePicker.IsLoaded Then
            If e.Property Is DateTimeValueProperty AndAlso e.NewValue <> _DateTimePicker._DateTimeValue Then _DateTimePicker.ucDateTimePicker_Loaded(d, Nothing)
            If e.Property Is DayTimeStartMinutesProperty Then _DateTimePicker.DayTimeStartMinutes = e.NewValue
            If e.Property Is DayTimeEndMinutesProperty Then _DateTimePicker.DayTimeEndMinutes = e.NewValue
            If e.Property Is TimeIncrementProperty Then _DateTimePicker.TimeIncrement = e.NewValue
            If e.Property Is DateMinimumProperty Then _DateTimePicker.DateMinimum = e.NewValue
            If e.Property Is DateMaximumProperty Then _DateTimePicker.DateMaximum = e.NewValue
        End If

        If e.Property Is DateTimeValueProperty Then _DateTimePicker.NotifyPropertyChanged("DateTimeValue")
        If e.Property Is DayTimeStartMinutesProperty Then _DateTimePicker.NotifyPropertyChanged("DayTimeStartMinutes")
        If e.Property Is DayTimeEndMinutesProperty Then _DateTimePicker.NotifyPropertyChanged("DayTimeEndMinutes")
        If e.Property Is TimeIncrementProperty Then _DateTimePicker.NotifyPropertyChanged("TimeIncrement")
        If e.Property Is DateMinimumProperty Then _DateTimePicker.NotifyPropertyChanged("DateMinimum")
        If e.Property Is DateMaximumProperty Then _DateTimePicker.NotifyPropertyChanged("DateMaximum")
    End Sub

    Private Sub ucDateTimePicker_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        ' Until this point, selection changes update the fields but never write DateTimeValue.
        Me._InDesignMode = DesignerProperties.GetIsInDesignMode(New DependencyObject)

        Me._DateTimeValue = DateTimeValue
        Me._SelectedDate = Me.DateTimeValue.Date
        ' Seconds are dropped. For example, 14:30:45 gives 14 × 60 + 30 = 870.
        Me._SelectedTime = Me.DateTimeValue.TimeOfDay.Hours * 60 + Me.DateTimeValue.TimeOfDay.Minutes

        Me._DayTimeStartMinutes = Me.DayTimeStartMinutes
        Me._DayTimeEndMinutes = Me.DayTimeEndMinutes
        Me._DateMinimum = Me.DateMinimum
        Me._DateMaximum = Me.DateMaximum
        Me._TimeIncrement = Me.TimeIncrement

        ' The list is built before the date is set. Setting SelectedIndex fires SelectionChanged,
        ' which writes DateTimeValue using the _SelectedDate from the line above. If the stored
        ' time matches no item, index 0 is chosen, so a value of 10:15 with a 60-minute increment
        ' and a start of 0 becomes midnight.
        call buildTimePicker()
        Me.DatePickerDate.SelectedDate = Me._SelectedDate

    End Sub

    Private Sub buildTimePicker()
        Dim TimeIncrement As Integer = Me.TimeIncrement
        ' The date serves only to format the times. An out-of-range AddMinutes throws, and the
        ' Catch below reports it, leaving the list partly filled.
        Dim dayStartTime As Date = Me.DateMinimum.Date.AddMinutes(Me._DayTimeStartMinutes)
        Dim dayEndTime As Date = Me.DateMinimum.Date.AddMinutes(Me._DayTimeEndMinutes)
        Dim curTime As Date = dayStartTime
        ' The counter starts from the dependency property, while dayStartTime uses the backing
        ' field. The two agree once Loaded or the setter has synced them.
        Dim curTimeMinutes As Integer = Me.DayTimeStartMinutes
        Dim selectedIndex As Integer = 0
        Dim itemsIndex As Integer = 0

        Try
            ' Clearing fires SelectionChanged with index -1, which that handler ignores.
            Me.ComboBoxTime.Items.Clear()

            ' The increment must be positive for curTime to pass dayEndTime and end the loop.
            While curTime <= dayEndTime
                Dim newItem As New ComboBoxItem
                ' The text follows the current culture's short time pattern. The Tag keeps the
                ' minute count for lookups.
                newItem.Content = curTime.ToShortTimeString
                newItem.Tag = curTimeMinutes
                itemsIndex = Me.ComboBoxTime.Items.Add(newItem)

                If curTimeMinutes = Me._SelectedTime Then
                    selectedIndex = itemsIndex
                End If

                curTimeMinutes += TimeIncrement
                ' Each time is recomputed from the base date rather than added to curTime, so it
                ' always stays in step with curTimeMinutes.
                curTime = Me.DateMinimum.Date.AddMinutes(curTimeMinutes)
            End While

            Me.ComboBoxTime.SelectedIndex = selectedIndex


        Catch ex As Exception
            Dim innerMessage As String = ""
            If ex.InnerException IsNot Nothing Then innerMessage = ex.InnerException.Message
            MessageBox.Show("From buildTimePicker ... " & ex.Message & vbCrLf & vbCrLf & innerMessage)

        End Try


    End Sub

    Private Sub DatePickerDate_SelectedDateChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles DatePickerDate.SelectedDateChanged
        Me._SelectedDate = Me.DatePickerDate.SelectedDate.GetValueOrDefault(Me._SelectedDate)
        If Me._InDesignMode = False Then Me.setDateTimeValue()
    End Sub

    Private Sub ComboBoxTime_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBoxTime.SelectionChanged
        If Me.ComboBoxTime.SelectedIndex > -1 Then
            ' Items are always ComboBoxItem objects built by buildTimePicker. The implicit casts
            ' from Object rely on Option Strict Off.
            Dim comboBoxItem As ComboBoxItem = Me.ComboBoxTime.Items.Item(Me.ComboBoxTime.SelectedIndex)
            Me._SelectedTime = comboBoxItem.Tag
            If Me._InDesignMode = False Then Me.setDateTimeValue()
        End If
    End Sub

    Private Sub setDateTimeValue()
        If Me._InDesignMode = False Then
            ' The date part of the selection is combined with the selected minutes. For example, a
            ' selected date at midnight plus 870 gives 14:30 on that date.
            ' This assigns through the property setter, so an unchanged result raises no
            ' DateTimeValueChanged event.
            Me.DateTimeValue = New Date(Me._SelectedDate.Ticks).Date.AddMinutes(Me._SelectedTime)
        End If

    End Sub

End Class
