Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.ComponentModel
Imports System.Windows.Threading

Partial Public Class zalvevikNumericUpDown
    Inherits UserControl
    Implements INotifyPropertyChanged

#Region "NotifyPropertyChanged"
    ''' <summary>
    ''' Raised by NotifyPropertyChanged for each registered property except TimerInterval, so
    ''' bindings and listeners that watch by name see the change.
    ''' </summary>
    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    Protected Sub NotifyPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
#End Region

#Region "Class Variables"
    ''' <summary>
    ''' Holds the last value accepted by the Value setter; the setter compares against this field
    ''' rather than the dependency property, and all three stepping paths add to or subtract from
    ''' it.
    ''' </summary>
    Private _Value As Integer
    Private _Increment As Integer
    Private _MinimumValue As Integer
    Private _MaximumValue As Integer
    Private _TimerInterval As Integer
    ''' <summary>
    ''' Starts True, so no ValueChangedEvent is raised for any Value set before Loaded runs and
    ''' checks the real design-mode state.
    ''' </summary>
    Private _InDesignMode As Boolean = True
    Private WithEvents _ButtonDownTimer As DispatcherTimer
    ''' <summary>
    ''' Records which button was pressed last, so each timer tick knows whether to step up or down.
    ''' </summary>
    Private _ButtonClicked As Button = Nothing
    ''' <summary>
    ''' Cleared by every timer tick while a button is held and set back to True on the next press;
    ''' the Click handlers step only while it is True.
    ''' </summary>
    Private _FireClick As Boolean = True
#End Region

#Region "Dependency Properties and Event Hanlders"
    'Define Dependency Properties
    Public Shared ValueProperty = DependencyProperty.Register("Value", GetType(Integer), GetType(zalvevikNumericUpDown), New PropertyMetadata(0, AddressOf ControlPropertyChanged))
    Public Shared IncrementProperty = DependencyProperty.Register("Increment", GetType(Integer), GetType(zalvevikNumericUpDown), New PropertyMetadata(1, AddressOf ControlPropertyChanged))
    Public Shared MinimumValueProperty = DependencyProperty.Register("MinimumValue", GetType(Integer), GetType(zalvevikNumericUpDown), New PropertyMetadata(0, AddressOf ControlPropertyChanged))
    ''' <summary>
    ''' The default maximum equals Integer.MaxValue, so out of the box only the minimum of 0 limits
    ''' the value.
    ''' </summary>
    Public Shared MaximumValueProperty = DependencyProperty.Register("MaximumValue", GetType(Integer), GetType(zalvevikNumericUpDown), New PropertyMetadata(Integer.MaxValue, AddressOf ControlPropertyChanged))
    Public Shared TimerIntervalProperty = DependencyProperty.Register("TimerInterval", GetType(Integer), GetType(zalvevikNumericUpDown), New PropertyMetadata(300, AddressOf ControlPropertyChanged))

    Public Event ValueChangedEvent(sender As Object, e As EventArgs)

    ''' <summary>
    ''' Shared callback for all five properties; it casts the owner back to the control and turns a
    ''' dependency-property change into the matching PropertyChanged name.
    ''' </summary>
    Private Shared Sub ControlPropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim vControl As zalvevikNumericUpDown = d
        If e.Property Is ValueProperty Then
            ' A value set through SetValue or a binding goes through the setter too; when the
            ' setter made the change itself, its equality check stops this call.
            vControl.Value = e.NewValue
            vControl.NotifyPropertyChanged("Value")
        End If

        If e.Property Is IncrementProperty Then
            vControl.NotifyPropertyChanged("Increment")
        End If

        If e.Property Is MinimumValueProperty Then
            vControl.NotifyPropertyChanged("MinimumValue")
        End If

        If e.Property Is MaximumValueProperty Then
            vControl.NotifyPropertyChanged("MaximumValue")
        End If

    End Sub
#End Region

#Region "Properties Section"
    Public Property Value As Integer
        Get
            Return GetValue(ValueProperty)
        End Get
        Set(value As Integer)
            ' Setting the current value again does nothing: the text is not rewritten and no event
            ' is raised. Because TextBoxValue_TextChanged feeds parsed text back into this setter,
            ' this equality check is what ends the text-to-value round trip.
            If _Value <> value Then
                _Value = value
                Me.SetValue(ValueProperty, value)
                ' Writing the text raises TextChanged, which parses this same number and calls
                ' this setter again; that call stops at the equality check above.
                TextBoxValue.Text = value.ToString

                'If the controls is not in design mode fire the events
                If Not _InDesignMode Then
                    RaiseEvent ValueChangedEvent(Me, New EventArgs)
                End If

            End If
        End Set
    End Property

    Public Property Increment As Integer
        Get
            Return GetValue(IncrementProperty)
        End Get
        Set(value As Integer)
            _Increment = value
            Me.SetValue(IncrementProperty, value)
        End Set
    End Property

    Public Property MinimumValue As Integer
        Get
            Return GetValue(MinimumValueProperty)
        End Get
        Set(value As Integer)
            _MinimumValue = value
            Me.SetValue(MinimumValueProperty, value)
        End Set
    End Property

    Public Property MaximumValue As Integer
        Get
            Return GetValue(MaximumValueProperty)
        End Get
        Set(value As Integer)
            _MaximumValue = value
            Me.SetValue(MaximumValueProperty, value)
        End Set
    End Property

    Public Property TimerInterval As Integer
        Get
            Return GetValue(TimerIntervalProperty)
        End Get
        Set(value As Integer)
            If _TimerInterval <> value Then
                _TimerInterval = value
                Me.SetValue(TimerIntervalProperty, value)
                'The timer is built when the control is loaded
                If _ButtonDownTimer IsNot Nothing Then
                    ' TimerInterval is in milliseconds; with the default of 300, a held button
                    ' steps about three times per second.
                    _ButtonDownTimer.Interval = New TimeSpan(0, 0, 0, 0, TimerInterval)
                End If
            End If
        End Set
    End Property

#End Region

#Region "Class Event Handlers"
    ''' <summary>
    ''' The design-mode flag and the timer are set up only here, so the repeat timer is Nothing
    ''' until the control has loaded.
    ''' </summary>
    Private Sub zalvevikNumericUpDown_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        'Check to see if the controls is in design mode
        _InDesignMode = DesignerProperties.GetIsInDesignMode(New DependencyObject)


        'Store the value and increment values in local variables
        _Value = Value
        _Increment = Increment
        'Set the Text field to be the value
        TextBoxValue.Text = Value.ToString


        'Build the Button Down Timer
        _ButtonDownTimer = New DispatcherTimer()
        _ButtonDownTimer.IsEnabled = False
        _ButtonDownTimer.Interval = New TimeSpan(0, 0, 0, 0, TimerInterval)
    End Sub

    ''' <summary>
    ''' Each typed chunk of text must convert to an Int32 by itself. A digit passes, but a letter, a
    ''' space or a lone "-" throws and is swallowed, so negative numbers cannot be typed in.
    ''' </summary>
    Private Sub zalvevikNumericUpDown_PreviewTextInput(sender As Object, e As Input.TextCompositionEventArgs) Handles Me.PreviewTextInput
        'try to convert the text into an Int32 if the converstion fails then set handle to true
        Try
            Convert.ToInt32(e.Text)
        Catch ex As Exception
            e.Handled = True
        End Try
    End Sub

#Region "Button Up"
    Private Sub ButtonUp_Click(sender As Object, e As RoutedEventArgs) Handles ButtonUp.Click
        ' A step outside the range is skipped, not clamped. For example, with value 10, Increment
        ' 5 and MaximumValue 12, the sum 15 is above 12, so the value stays at 10.
        If _FireClick Then
            'Increment the value to be tested
            Dim IncrementValue As Integer = _Value + Increment

            'Check to ensure the vaue is within the limits before updating the value.
            If IncrementValue <= MaximumValue And IncrementValue >= MinimumValue Then
                Value = IncrementValue
            End If
        End If

    End Sub

    ''' <summary>
    ''' Preview events tunnel before the Button handles the mouse itself, so the repeat timer starts
    ''' as soon as the button is pressed.
    ''' </summary>
    Private Sub ButtonUp_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles ButtonUp.PreviewMouseLeftButtonDown
        _ButtonClicked = ButtonUp
        _FireClick = True

        _ButtonDownTimer.IsEnabled = True
    End Sub
    ''' <summary>
    ''' Stops the repeat.
    ''' </summary>
    Private Sub ButtonUp_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles ButtonUp.PreviewMouseLeftButtonUp
        _ButtonDownTimer.IsEnabled = False
    End Sub
#End Region

#Region "Button Down"
    ''' <summary>
    ''' Same range rule as ButtonUp_Click, applied to _Value minus Increment. For example, with
    ''' value 2, Increment 5 and MinimumValue 0, the result -3 is below 0, so the value does not
    ''' change.
    ''' </summary>
    Private Sub ButtonDown_Click(sender As Object, e As RoutedEventArgs) Handles ButtonDown.Click
        If _FireClick Then
            'Increment the value to be tested
            Dim IncrementValue As Integer = _Value - Increment

            'Check to ensure the value is within the limits before updating the value.
            If IncrementValue <= MaximumValue And IncrementValue >= MinimumValue Then
                Value = IncrementValue
            End If
        End If
    End Sub

    Private Sub ButtonDown_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles ButtonDown.PreviewMouseLeftButtonDown
        _ButtonClicked = ButtonDown
        _FireClick = True

        _ButtonDownTimer.IsEnabled = True
    End Sub
    Private Sub ButtonDown_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles ButtonDown.PreviewMouseLeftButtonUp
        _ButtonDownTimer.IsEnabled = False
    End Sub
#End Region

    ''' <summary>
    ''' Text that does not parse, or that falls outside the limits, is replaced with the current
    ''' value. For example, with limits 0 to 10 and a value of 4, typing "15" puts "4" back in the
    ''' box. That rewrite raises this handler again, and this time the text parses to the unchanged
    ''' value.
    ''' </summary>
    Private Sub TextBoxValue_TextChanged(sender As Object, e As TextChangedEventArgs) Handles TextBoxValue.TextChanged
        'Get the value of the control
        Dim InputValue As Integer

        'Check that the text is a number within the min and max values
        If Integer.TryParse(TextBoxValue.Text, InputValue) AndAlso (InputValue <= MaximumValue And InputValue >= MinimumValue) Then
            'It is so set the value to the new value
            Value = InputValue
        Else
            TextBoxValue.Text = Value.ToString
        End If
    End Sub

#End Region

#Region "Class Spinner Functions and Routines"
    ''' <summary>
    ''' Shared stepping logic for the timer. Any button other than ButtonDown counts as up.
    ''' </summary>
    Private Sub spinnerUpdate(buttonClicked As Button)
        'Declare a variable to hold the increment value
        Dim IncrementValue As Integer

        'Determine which button has been clicked and either increase or decrease the value of the control
        If buttonClicked Is ButtonDown Then
            'Decrease the value
            IncrementValue = _Value - Increment
        Else
            'Increase the value
            IncrementValue = _Value + Increment
        End If


        'Check to ensure the increment value is within the limits before updating the value.
        If IncrementValue <= MaximumValue And IncrementValue >= MinimumValue Then
            Value = IncrementValue
        End If
    End Sub


    ''' <summary>
    ''' The first tick comes one full interval after the press. For example, holding for 1000 ms at
    ''' 300 ms gives ticks at 300, 600 and 900, which is three steps.
    ''' </summary>
    Private Sub _ButtonDownTimer_Tick(sender As Object, e As EventArgs) Handles _ButtonDownTimer.Tick
        _FireClick = False
        spinnerUpdate(_ButtonClicked)
    End Sub

#End Region

End Class
