Imports System.ComponentModel
Imports System.Windows
Imports Dbi.WpfControl
Imports Dbi.WpfControl.dbiSchedule

''' <summary>
''' Serves as the data source for a dbiSchedule control. The constructor fills columns, five weekday
''' schedules, resources and blocked hours. Public handlers respond to time bar events, day
''' selection and button clicks. The Hours Committed cell of each top-level resource is recomputed
''' for one day at a time by updateHoursCommitted.
''' </summary>
Public Class MainPageViewModel
    Inherits DependencyObject

    ''' <summary>
    ''' The call order matters because LoadCustomAreas walks Schedules, so it must run after
    ''' LoadScheduleObjects or no blocked hours are created. Every collection is replaced with a
    ''' fresh one, so no two view models fill the default instance from the registration metadata.
    ''' </summary>
    Sub New()
        ScheduleItems = New dbiListItemCollection()
        Schedules = New dbiScheduleObjectCollection()
        ListColumns = New dbiColumnItemCollection()
        CustomAreas = New dbiCustomAreaCollection()
        Links = New dbiLinkItemCollection()

        ' Creates the Description and Hours Committed columns first, so index 1 refers to Hours
        ' Committed when the resource cells are written.
        LoadListColumns()
        LoadScheduleObjects()
        LoadScheduleItems()
        LoadCustomAreas()
    End Sub

#Region "Public DependencyProperty Properties"

    Public Property ScheduleItems() As dbiListItemCollection
        Get
            Return GetValue(ScheduleItemsProperty)
        End Get
        Set(ByVal value As dbiListItemCollection)
            SetValue(ScheduleItemsProperty, value)
        End Set

    End Property
    ''' <summary>
    ''' Each registration routes value changes through SchedulePropertyChanged. That callback fires
    ''' only when the property is given a new value, not when items are added to or removed from the
    ''' collection it holds.
    ''' </summary>
    Public Shared ReadOnly ScheduleItemsProperty As DependencyProperty = _
        DependencyProperty.Register("ScheduleItems",
                                    GetType(dbiListItemCollection),
                                    GetType(MainPageViewModel),
                                    New PropertyMetadata(New dbiListItemCollection(), New PropertyChangedCallback(AddressOf SchedulePropertyChanged)))

    Public Property Schedules() As dbiScheduleObjectCollection
        Get
            Return GetValue(SchedulesProperty)
        End Get
        Set(ByVal value As dbiScheduleObjectCollection)
            SetValue(SchedulesProperty, value)
        End Set

    End Property
    Public Shared ReadOnly SchedulesProperty = _
        DependencyProperty.Register("Schedules",
                                    GetType(dbiScheduleObjectCollection),
                                    GetType(MainPageViewModel),
                                    New PropertyMetadata(New dbiScheduleObjectCollection(), New PropertyChangedCallback(AddressOf SchedulePropertyChanged)))

    Public Property ListColumns() As dbiColumnItemCollection
        Get
            Return GetValue(ListColumnsProperty)
        End Get
        Set(ByVal value As dbiColumnItemCollection)
            SetValue(ListColumnsProperty, value)
        End Set

    End Property
    Public Shared ReadOnly ListColumnsProperty = _
        DependencyProperty.Register("ListColumns",
                                    GetType(dbiColumnItemCollection),
                                    GetType(MainPageViewModel),
                                    New PropertyMetadata(New dbiColumnItemCollection(), New PropertyChangedCallback(AddressOf SchedulePropertyChanged)))

    Public Property CustomAreas() As dbiCustomAreaCollection
        Get
            Return GetValue(CustomAreasProperty)
        End Get
        Set(ByVal value As dbiCustomAreaCollection)
            SetValue(CustomAreasProperty, value)
        End Set

    End Property
    Public Shared ReadOnly CustomAreasProperty = _
        DependencyProperty.Register("CustomAreas",
                                    GetType(dbiCustomAreaCollection),
                                    GetType(MainPageViewModel),
                                    New PropertyMetadata(New dbiCustomAreaCollection(), New PropertyChangedCallback(AddressOf SchedulePropertyChanged)))

    Public Property Links() As dbiLinkItemCollection
        Get
            Return GetValue(LinksProperty)
        End Get
        Set(ByVal value As dbiLinkItemCollection)
            SetValue(LinksProperty, value)
        End Set

    End Property
    Public Shared ReadOnly LinksProperty = _
        DependencyProperty.Register("Links",
                                    GetType(dbiLinkItemCollection),
                                    GetType(MainPageViewModel),
                                    New PropertyMetadata(New dbiLinkItemCollection(), New PropertyChangedCallback(AddressOf SchedulePropertyChanged)))

    ''' <summary>
    ''' Index into Schedules for the day currently shown. The remove handler and the day selection
    ''' handler read it to pick the date for the hour totals. Index 0 is Monday, matching the
    ''' default of 0.
    ''' </summary>
    Public Property SelectedSchedule() As Integer
        Get
            Return GetValue(SelectedScheduleProperty)
        End Get
        Set(ByVal value As Integer)
            SetValue(SelectedScheduleProperty, value)
        End Set

    End Property
    Public Shared ReadOnly SelectedScheduleProperty = _
        DependencyProperty.Register("SelectedSchedule",
                                    GetType(Integer),
                                    GetType(MainPageViewModel),
                                    New PropertyMetadata(0, New PropertyChangedCallback(AddressOf SchedulePropertyChanged)))

    ''' <summary>
    ''' Set to 0 during loading so that Monday is selected first. The selection handler updates
    ''' SelectedSchedule, not this property.
    ''' </summary>
    Public Property ComboDOWSelectedIndex() As Integer
        Get
            Return GetValue(ComboDOWSelectedIndexProperty)
        End Get
        Set(ByVal value As Integer)
            SetValue(ComboDOWSelectedIndexProperty, value)
        End Set

    End Property
    Public Shared ReadOnly ComboDOWSelectedIndexProperty = _
        DependencyProperty.Register("ComboDOWSelectedIndex",
                                    GetType(Integer),
                                    GetType(MainPageViewModel),
                                    New PropertyMetadata(0, New PropertyChangedCallback(AddressOf SchedulePropertyChanged)))

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Filled in the same order as Schedules, so a combo index here is also the index of that day's
    ''' schedule object. It is a plain list and raises no change notification.
    ''' </summary>
    Public Property DaysOfTheWeek As New List(Of String)

#End Region

#Region "Public Events"

    ''' <summary>
    ''' Raised by NotifyPropertyChanged whenever one of the dependency properties gets a new value,
    ''' so bindings that listen for PropertyChanged refresh.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler

#End Region

#Region "Private Data Members"

    ''' <summary>
    ''' Counts insertions over the lifetime of the view model and is never decremented. After three
    ''' inserts and one removal, the next bar is still labelled "TimeBar 4".
    ''' </summary>
    Private _timeBarCountr As Integer = 0

#End Region

#Region "Protected Methods"

    Protected Sub NotifyPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    ' Force update after PropertyChanged thrown.
    Private Shared Sub SchedulePropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)

        ' The sender is always this view model type, because every registration above names
        ' MainPageViewModel as the owner and this method as the callback.
        Dim sched As MainPageViewModel = CType(d, MainPageViewModel)

        ' Each test compares against the property registered once for the type, then raises the
        ' property's public name, so a new dependency property needs a matching test here.
        If (e.Property Is ScheduleItemsProperty) Then
            sched.NotifyPropertyChanged("ScheduleItems")
        End If

        If (e.Property Is SchedulesProperty) Then
            sched.NotifyPropertyChanged("Schedules")
        End If

        If (e.Property Is ListColumnsProperty) Then
            sched.NotifyPropertyChanged("ListColumns")
        End If

        If (e.Property Is CustomAreasProperty) Then
            sched.NotifyPropertyChanged("CustomAreas")
        End If

        If (e.Property Is LinksProperty) Then
            sched.NotifyPropertyChanged("Links")
        End If

        If (e.Property Is SelectedScheduleProperty) Then
            sched.NotifyPropertyChanged("SelectedSchedule")
        End If

        If (e.Property Is ComboDOWSelectedIndexProperty) Then
            sched.NotifyPropertyChanged("ComboDOWSelectedIndex")
        End If

    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Labels the new bar before recomputing, then totals the hours for the resource that owns the
    ''' sub-resource row and for the bar's own day.
    ''' </summary>
    Public Sub AfterTimeBarInserted(ByVal sender As Object, ByVal e As Dbi.WpfControl.dbiSchedule.AfterTimeBarInsertedEventArgs)
        _timeBarCountr += 1
        e.TimeBarItem.Text = "TimeBar " & _timeBarCountr.ToString
        Me.updateHoursCommitted(e.ListItem.Parent, e.TimeBarItem.Start.Date)
    End Sub

    ''' <summary>
    ''' A resize changes only the length of the bar, so only its owning resource needs a new total
    ''' for the day the bar starts on.
    ''' </summary>
    Public Sub AfterTimeBarSized(ByVal sender As Object, ByVal e As Dbi.WpfControl.dbiSchedule.AfterTimeBarSizedEventArgs)
        Me.updateHoursCommitted(e.ListItem.Parent, e.TimeBarItem.Start.Date)
    End Sub

    ''' <summary>
    ''' When ListItemTo is Nothing, neither total changes. Otherwise both the old and new owning
    ''' resources are recomputed for the date the bar now starts on. If both rows share one parent,
    ''' that resource is simply recomputed twice.
    ''' </summary>
    Public Sub AfterTimeBarMoved(ByVal sender As Object, ByVal e As Dbi.WpfControl.dbiSchedule.AfterTimeBarMovedEventArgs)
        If e.ListItemTo IsNot Nothing Then
            Me.updateHoursCommitted(e.ListItemFrom.Parent, e.TimeBarItem.Start.Date) 'remove time from the from listitem
            Me.updateHoursCommitted(e.ListItemTo.Parent, e.TimeBarItem.Start.Date)
        End If
    End Sub

    Public Sub AfterTimeBarRemoved(ByVal sender As Object, ByVal e As Dbi.WpfControl.dbiSchedule.AfterTimeBarRemovedEventArgs)
        ' The removed bar's date is not used. The total is recomputed for the day selected in the
        ' combo box.
        Me.updateHoursCommitted(e.ListItem.Parent, Me.Schedules.Item(Me.SelectedSchedule).Start.Date)
    End Sub

    ''' <summary>
    ''' Relies on the combo's items following the order of DaysOfTheWeek. Selecting index 2 points
    ''' SelectedSchedule at Wednesday, and every top-level resource then shows its Wednesday hours.
    ''' </summary>
    Public Sub comboBoxDayOfWeek_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        Dim combo As System.Windows.Controls.ComboBox = sender
        SelectedSchedule = combo.SelectedIndex

        For Each listItem As Dbi.WpfControl.dbiSchedule.dbiListItem In Me.ScheduleItems
            Me.updateHoursCommitted(listItem, Me.Schedules.Item(Me.SelectedSchedule).Start.Date)
        Next

    End Sub

    ''' <summary>
    ''' Matches the shape of the loaded resources: one "0.00" hours cell and ReadOnly. Inserting at
    ''' 0 makes the new resource the target of the sub-resource and note buttons, which always act
    ''' on the first item.
    ''' </summary>
    Public Sub AddResource(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim ri As New Dbi.WpfControl.dbiSchedule.dbiListItem("New Resource")
        Dim rc As New Dbi.WpfControl.dbiSchedule.dbiListCell("0.00")
        ri.Cells.Add(rc)
        ri.ReadOnly = True
        Me.ScheduleItems.Insert(0, ri) 'insert this parent resource at the first position
    End Sub

    ''' <summary>
    ''' Always removes the first resource together with its sub-resources, and does nothing when the
    ''' list is empty.
    ''' </summary>
    Public Sub RemoveResource(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        If Me.ScheduleItems.Count > 0 Then
            Dim removeResource As Dbi.WpfControl.dbiSchedule.dbiListItem = Me.ScheduleItems.Item(0)
            Me.ScheduleItems.Remove(removeResource)
        End If
    End Sub

    ''' <summary>
    ''' Appends the child to the first resource and expands it so the new row is visible. Nothing
    ''' happens when no resources exist.
    ''' </summary>
    Public Sub AddSubResource(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        If Me.ScheduleItems.Count > 0 Then
            Dim parentResource As Dbi.WpfControl.dbiSchedule.dbiListItem = Me.ScheduleItems.Item(0)
            Dim ri2 As New Dbi.WpfControl.dbiSchedule.dbiListItem("New Sub-Resource")
            parentResource.Items.Add(ri2)
            parentResource.Expand()
        End If

    End Sub

    ''' <summary>
    ''' Removes the last child of the first resource. Nothing happens when there are no resources or
    ''' the first has no children.
    ''' </summary>
    Public Sub RemoveSubResource(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        If Me.ScheduleItems.Count > 0 Then
            If Me.ScheduleItems.Item(0).Items.Count > 0 Then
                Dim removeSubResource As Dbi.WpfControl.dbiSchedule.dbiListItem = Me.ScheduleItems.Item(0).Items.Item(Me.ScheduleItems.Item(0).Items.Count - 1)
                Me.ScheduleItems.Item(0).Items.Remove(removeSubResource)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Notes are added as a set of one per weekday and cleared as a set by RemoveNote. Checking for
    ''' an empty Notes collection is what keeps a second set from being added.
    ''' </summary>
    Public Sub AddNote(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        If Me.ScheduleItems.Count > 0 Then ' only add if there are items in the list
            If Me.ScheduleItems.Item(0).Notes.Count = 0 Then ' only one note allowed per resource
                For Each obj As Dbi.WpfControl.dbiSchedule.dbiScheduleObject In Me.Schedules ' add a note for each day
                    Dim note As New dbiScheduleNote()
                    ' Six hours after the 8:00 start gives 14:00 on each day. Rebuilding from
                    ' Ticks keeps that clock time, but the result has DateTimeKind.Unspecified.
                    note.NoteTime = New DateTime(obj.Start.AddHours(6).Ticks)
                    ' DayOfWeek.ToString gives the English day name, so Monday's note reads "New
                    ' Note Monday".
                    note.Text = "New Note " & obj.Start.DayOfWeek.ToString()
                    note.Locked = False
                    Me.ScheduleItems.Item(0).Notes.Add(note)
                Next
            Else

                MessageBox.Show("Please Remove Note before selecting to Add a Note.", "dbiScheduleWPF MVVM Sample", MessageBoxButton.OK)

            End If
        End If
    End Sub

    ''' <summary>
    ''' Clear removes the note on every weekday at once, mirroring how AddNote adds them as a set.
    ''' </summary>
    Public Sub RemoveNote(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        If Me.ScheduleItems.Count > 0 Then ' only remove if there are items in the list
            If Me.ScheduleItems.Item(0).Notes.Count > 0 Then
                Me.ScheduleItems.Item(0).Notes.Clear() 'remove the notes
            Else

                MessageBox.Show("Please Add a Note before selecting to Remove a Note.", "dbiScheduleWPF MVVM Sample", MessageBoxButton.OK)

            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds one guideline at 14:00 (start plus six hours) to every weekday. Nothing prevents
    ''' repeats, so each click stacks another line at the same time.
    ''' </summary>
    Public Sub AddGuideline(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        For Each Obj As Dbi.WpfControl.dbiSchedule.dbiScheduleObject In Me.Schedules
            Dim gl As New Dbi.WpfControl.dbiSchedule.dbiGuideLine()
            gl.LineTime = New DateTime(Obj.Start.AddHours(6).Ticks)
            Obj.GuideLines.Add(gl)
        Next
    End Sub

    ''' <summary>
    ''' Removes every guideline on every day, including any added by repeated AddGuideline clicks.
    ''' </summary>
    Public Sub RemoveGuideline(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        For Each Obj As Dbi.WpfControl.dbiSchedule.dbiScheduleObject In Me.Schedules
            Obj.GuideLines.Clear()
        Next
    End Sub

#End Region

#Region "Private Methods"

    Private Sub LoadListColumns()
        ListColumns.Add(New Dbi.WpfControl.dbiSchedule.dbiColumnItem("Description", 180)) ' Add a column
        ListColumns.Add(New Dbi.WpfControl.dbiSchedule.dbiColumnItem("Hours Committed", 250)) ' Add another column
        ' Both the list text and the header text of Hours Committed are left-aligned; the
        ' Description column keeps the control's defaults.
        ListColumns(1).ListTextAlign = Dbi.WpfControl.dbiSchedule.enumAlignment.Left
        ListColumns(1).TextAlign = Dbi.WpfControl.dbiSchedule.enumAlignment.Left
    End Sub

    ''' <summary>
    ''' Builds Monday to Friday of the week containing today. Each day runs from 8:00 to 18:00, with
    ''' a ruler split into four divisions and times shown in the "t" short-time format.
    ''' </summary>
    Private Sub LoadScheduleObjects()
        Dim so As Dbi.WpfControl.dbiSchedule.dbiScheduleObject 'schedule object that represents the days of the week

        Dim dateFirstMonday As DateTime = getFirstMonday()

        For daysOffset As Integer = 0 To 4
            so = New Dbi.WpfControl.dbiSchedule.dbiScheduleObject()

            ' Start and End share the same day offset, so every schedule object covers ten hours
            ' on a single date. That is why the hour totals can match bars by date alone.
            so.Start = dateFirstMonday.AddDays(daysOffset).AddHours(8)
            so.End = dateFirstMonday.AddDays(daysOffset).AddHours(18) '10h
            so.RulerAlign = Dbi.WpfControl.dbiSchedule.enumRulerAlign.Middle
            so.RulerDivisions = 4
            so.TimeFormat = "t"
            Me.Schedules.Add(so)
        Next

        ' The names are added in the same order as the loop above, Monday at offset 0 through
        ' Friday at offset 4, which keeps combo indexes aligned with Schedules.
        Me.DaysOfTheWeek.Add("Monday")
        Me.DaysOfTheWeek.Add("Tuesday")
        Me.DaysOfTheWeek.Add("Wednesday")
        Me.DaysOfTheWeek.Add("Thursday")
        Me.DaysOfTheWeek.Add("Friday")

        Me.ComboDOWSelectedIndex = 0

    End Sub

    ''' <summary>
    ''' Creates five resources, each with three sub-resources. Only the resources get the "0.00"
    ''' hours cell, because updateHoursCommitted writes totals on the parent and reads time bars
    ''' from its children.
    ''' </summary>
    Private Sub LoadScheduleItems()
        'add data to resources

        Dim parentResource1 As New dbiListItem("Resource 1") ' Add a resource
        Dim rCell1 As New dbiListCell("0.00")
        parentResource1.Cells.Add(rCell1)
        parentResource1.ReadOnly = True
        ' ExpandAll runs before the children are added. Later additions through AddSubResource
        ' call Expand explicitly.
        parentResource1.ExpandAll()

        Dim subr11 As New dbiListItem("Sub-Resource 1-1") ' Add a sub-resource
        Dim subr12 As New dbiListItem("Sub-Resource 1-2") ' Add another sub-resource
        Dim subr13 As New dbiListItem("Sub-Resource 1-3") ' Add another sub-resource
        parentResource1.Items.Add(subr11) ' Add the sub-resource to the resource
        parentResource1.Items.Add(subr12) ' Add another sub-resource to the resource
        parentResource1.Items.Add(subr13) ' Add another sub-resource to the resource
        ScheduleItems.Add(parentResource1) ' Add the resource to the schedule

        Dim parentResource2 As New dbiListItem("Resource 2") ' Add a resource
        Dim rCell2 As New dbiListCell("0.00")
        parentResource2.Cells.Add(rCell2)
        parentResource2.ReadOnly = True
        parentResource2.ExpandAll()

        Dim subr21 As New dbiListItem("Sub-Resource 2-1") ' Add a sub-resource
        Dim subr22 As New dbiListItem("Sub-Resource 2-2") ' Add another sub-resource
        Dim subr23 As New dbiListItem("Sub-Resource 2-3") ' Add another sub-resource
        parentResource2.Items.Add(subr21) ' Add the sub-resource to the resource
        parentResource2.Items.Add(subr22) ' Add another sub-resource to the resource
        parentResource2.Items.Add(subr23) ' Add another sub-resource to the resource
        ScheduleItems.Add(parentResource2) ' Add the resource to the schedule

        Dim parentResource3 As New dbiListItem("Resource 3") ' Add a resource
        Dim rCell3 As New dbiListCell("0.00")
        parentResource3.Cells.Add(rCell3)
        parentResource3.ReadOnly = True
        parentResource3.ExpandAll()

        Dim subr31 As New dbiListItem("Sub-Resource 3-1") ' Add a sub-resource
        Dim subr32 As New dbiListItem("Sub-Resource 3-2") ' Add another sub-resource
        Dim subr33 As New dbiListItem("Sub-Resource 3-3") ' Add another sub-resource
        parentResource3.Items.Add(subr31) ' Add the sub-resource to the resource
        parentResource3.Items.Add(subr32) ' Add another sub-resource to the resource
        parentResource3.Items.Add(subr33) ' Add another sub-resource to the resource
        ScheduleItems.Add(parentResource3) ' Add the resource to the schedule

        Dim parentResource4 As New dbiListItem("Resource 4") ' Add a resource
        Dim rCell4 As New dbiListCell("0.00")
        parentResource4.Cells.Add(rCell4)
        parentResource4.ReadOnly = True
        parentResource4.ExpandAll()

        Dim subr41 As New dbiListItem("Sub-Resource 4-1") ' Add a sub-resource
        Dim subr42 As New dbiListItem("Sub-Resource 4-2") ' Add another sub-resource
        Dim subr43 As New dbiListItem("Sub-Resource 4-3") ' Add another sub-resource
        parentResource4.Items.Add(subr41) ' Add the sub-resource to the resource
        parentResource4.Items.Add(subr42) ' Add another sub-resource to the resource
        parentResource4.Items.Add(subr43) ' Add another sub-resource to the resource
        ScheduleItems.Add(parentResource4) ' Add the resource to the schedule

        Dim parentResource5 As New dbiListItem("Resource 5") ' Add a resource
        Dim rCell5 As New dbiListCell("0.00")
        parentResource5.Cells.Add(rCell5)
        parentResource5.ReadOnly = True
        parentResource5.ExpandAll()

        Dim subr51 As New dbiListItem("Sub-Resource 5-1") ' Add a sub-resource
        Dim subr52 As New dbiListItem("Sub-Resource 5-2") ' Add another sub-resource
        Dim subr53 As New dbiListItem("Sub-Resource 5-3") ' Add another sub-resource
        parentResource5.Items.Add(subr51) ' Add the sub-resource to the resource
        parentResource5.Items.Add(subr52) ' Add another sub-resource to the resource
        parentResource5.Items.Add(subr53) ' Add another sub-resource to the resource
        ScheduleItems.Add(parentResource5) ' Add the resource to the schedule

    End Sub

    ''' <summary>
    ''' Must run after LoadScheduleObjects; with an empty Schedules the loop adds nothing. Each
    ''' weekday gets exactly one area.
    ''' </summary>
    Private Sub LoadCustomAreas()
        For Each schedObj As Dbi.WpfControl.dbiSchedule.dbiScheduleObject In Schedules
            Dim CustObj As New dbiCustomArea() ' Create custom areas
            ' Sample for blocking out a 1 hour time block.
            CustObj.Start = schedObj.Start.AddHours(4)
            ' Four to five hours after the 8:00 start, so 12:00 to 13:00 is the blocked hour each
            ' day.
            CustObj.End = schedObj.Start.AddHours(5)
            ' DeadZone is set on every area, so each one marks its hour as a blocked span of the
            ' schedule.
            CustObj.DeadZone = True
            CustomAreas.Add(CustObj)
        Next
    End Sub

    ''' <summary>
    ''' Steps back one day at a time until it reaches Monday, at most six steps. If today is Monday
    ''' it returns today; on a Sunday it returns the Monday six days earlier. The result keeps the
    ''' midnight time of DateTime.Today.
    ''' </summary>
    Private Function getFirstMonday() As DateTime
        Dim d As DateTime = DateTime.Today

        While d.DayOfWeek <> DayOfWeek.Monday
            d = d.AddDays(-1.0)
        End While

        Return d

    End Function

    ''' <summary>
    ''' Sums only the time bars on the direct children of the given resource whose start date equals
    ''' the given date. Bars on deeper levels or on the resource itself are not counted. Callers
    ''' always pass a Date part, so the comparison sees midnight on both sides.
    ''' </summary>
    Private Sub updateHoursCommitted(ByVal Resource2Update As Dbi.WpfControl.dbiSchedule.dbiListItem, ByVal dateOfScheduleObject As Date)

        Dim TotalTimeOfTimeBarsInMin As Double = 0

        For Each subResource As Dbi.WpfControl.dbiSchedule.dbiListItem In Resource2Update.Items

            For Each tb As Dbi.WpfControl.dbiSchedule.dbiTimeBarItem In subResource.TimeBars

                ' A bar is assigned to the day it starts on. Because every schedule ends at 18:00,
                ' a bar cannot run past midnight within one schedule.
                If Date.Compare(tb.Start.Date, dateOfScheduleObject) = 0 Then
                    ' Uses the difference in ticks between End and Start, so a 9:00 to 10:30 bar
                    ' counts 90 minutes.
                    TotalTimeOfTimeBarsInMin += New TimeSpan(tb.End.Ticks - tb.Start.Ticks).TotalMinutes
                End If

            Next

        Next

        ' Writes to cell index 1, the same index as Hours Committed in ListColumns. With bars of
        ' 90 and 45 minutes, 135 / 60 gives "2.25"; with no bars the result is "0.00".
        Resource2Update.Cells.Item(1).Text = (TotalTimeOfTimeBarsInMin / 60).ToString("#0.00") ' Store total time as hours with two decimals.

    End Sub

#End Region


End Class
