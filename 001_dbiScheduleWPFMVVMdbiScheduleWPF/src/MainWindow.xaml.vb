''' <summary>
''' The view of the MVVM sample: a MainPageViewModel is its DataContext, so the schedule's
''' collections and the day combo bind to it, and each event is handed to its handler there.
''' </summary>
Partial Public Class MainWindow

    Public Sub New()
        Dim viewModel As New MainPageViewModel()
        ' Set before the markup loads, so the bindings find their source at once.
        DataContext = viewModel
        InitializeComponent()

        AddHandler dbiScheduleWPF1.AfterTimeBarInserted, AddressOf viewModel.AfterTimeBarInserted
        AddHandler dbiScheduleWPF1.AfterTimeBarSized, AddressOf viewModel.AfterTimeBarSized
        AddHandler dbiScheduleWPF1.AfterTimeBarMoved, AddressOf viewModel.AfterTimeBarMoved
        AddHandler dbiScheduleWPF1.AfterTimeBarRemoved, AddressOf viewModel.AfterTimeBarRemoved
        AddHandler comboBoxDayOfWeek.SelectionChanged, AddressOf viewModel.comboBoxDayOfWeek_SelectionChanged
        AddHandler buttonAddResource.Click, AddressOf viewModel.AddResource
        AddHandler buttonRemoveResource.Click, AddressOf viewModel.RemoveResource
        AddHandler buttonAddSubResource.Click, AddressOf viewModel.AddSubResource
        AddHandler buttonRemoveSubResource.Click, AddressOf viewModel.RemoveSubResource
        AddHandler buttonAddNote.Click, AddressOf viewModel.AddNote
        AddHandler buttonRemoveNote.Click, AddressOf viewModel.RemoveNote
        AddHandler buttonAddGuideline.Click, AddressOf viewModel.AddGuideline
        AddHandler buttonRemoveGuideline.Click, AddressOf viewModel.RemoveGuideline
    End Sub

End Class
