' Stand-in for the third-party schedule control: a plain control written from its callers. It lays
' out the rows and schedules, draws them as rectangles and text, redraws a few times a second,
' scrolls the rows and the time axis with the mouse wheel, answers the hit-test queries, turns
' mouse gestures into edits and events, and keeps the undo and redo history. Appearance settings
' are only held.
Imports System.Globalization

Namespace Dbi.WpfControl.dbiSchedule

    Public Class dbiScheduleWPF
        Inherits Control

        Public Shared ReadOnly ItemsProperty As DependencyProperty = DependencyProperty.Register("Items", GetType(dbiListItemCollection), GetType(dbiScheduleWPF), New PropertyMetadata(Nothing, AddressOf ModelReplaced))
        Public Shared ReadOnly SchedulesProperty As DependencyProperty = DependencyProperty.Register("Schedules", GetType(dbiScheduleObjectCollection), GetType(dbiScheduleWPF), New PropertyMetadata(Nothing, AddressOf ModelReplaced))
        Public Shared ReadOnly ListColumnsProperty As DependencyProperty = DependencyProperty.Register("ListColumns", GetType(dbiColumnItemCollection), GetType(dbiScheduleWPF), New PropertyMetadata(Nothing, AddressOf ModelReplaced))
        Public Shared ReadOnly CustomAreasProperty As DependencyProperty = DependencyProperty.Register("CustomAreas", GetType(dbiCustomAreaCollection), GetType(dbiScheduleWPF), New PropertyMetadata(Nothing, AddressOf ModelReplaced))
        Public Shared ReadOnly LinksProperty As DependencyProperty = DependencyProperty.Register("Links", GetType(dbiLinkItemCollection), GetType(dbiScheduleWPF), New PropertyMetadata(Nothing, AddressOf ModelReplaced))

        Private Enum Gesture
            None
            Insert
            Move
            Size
            MoveRow
        End Enum

        Private _firstDrawn As Boolean
        Private _editMode As enumEditMode = enumEditMode.Normal
        Private ReadOnly _selected As New List(Of dbiTimeBarItem)
        Private _group As Integer
        Private _gesture As Gesture
        Private _downPoint As Point
        Private _dragBar As dbiTimeBarItem
        Private _dragRow As dbiListItem
        Private _linkFrom As dbiTimeBarItem
        ''' <summary>The rows scrolled off the top by the mouse wheel.</summary>
        Private _firstRow As Integer
        ''' <summary>The model raises no change events, so changes made from outside show at the next tick.</summary>
        Private WithEvents _redrawTimer As New DispatcherTimer With {.Interval = TimeSpan.FromMilliseconds(250), .IsEnabled = True}

        Public Sub New()
            Focusable = True
            ClipToBounds = True
            Items = New dbiListItemCollection
            Schedules = New dbiScheduleObjectCollection With {.DefaultSchedule = New dbiScheduleObject With {.Start = Date.Today, .End = Date.Today.AddDays(1)}}
            Schedules.Add(Schedules.DefaultSchedule)
            ListColumns = New dbiColumnItemCollection
            CustomAreas = New dbiCustomAreaCollection
            Links = New dbiLinkItemCollection
        End Sub

#Region "Properties"

        Public Property Items As dbiListItemCollection
            Get
                Return CType(GetValue(ItemsProperty), dbiListItemCollection)
            End Get
            Set(value As dbiListItemCollection)
                SetValue(ItemsProperty, value)
            End Set
        End Property

        Public Property Schedules As dbiScheduleObjectCollection
            Get
                Return CType(GetValue(SchedulesProperty), dbiScheduleObjectCollection)
            End Get
            Set(value As dbiScheduleObjectCollection)
                SetValue(SchedulesProperty, value)
            End Set
        End Property

        Public Property ListColumns As dbiColumnItemCollection
            Get
                Return CType(GetValue(ListColumnsProperty), dbiColumnItemCollection)
            End Get
            Set(value As dbiColumnItemCollection)
                SetValue(ListColumnsProperty, value)
            End Set
        End Property

        Public Property CustomAreas As dbiCustomAreaCollection
            Get
                Return CType(GetValue(CustomAreasProperty), dbiCustomAreaCollection)
            End Get
            Set(value As dbiCustomAreaCollection)
                SetValue(CustomAreasProperty, value)
            End Set
        End Property

        Public Property Links As dbiLinkItemCollection
            Get
                Return CType(GetValue(LinksProperty), dbiLinkItemCollection)
            End Get
            Set(value As dbiLinkItemCollection)
                SetValue(LinksProperty, value)
            End Set
        End Property

        Public ReadOnly Property Images As New List(Of ImageSource)
        Public Property HeaderHeight As Integer = 40
        Public Property ListWidth As Integer = 150
        Public Property SplitterBarWidth As Integer = 4
        Public Property ListItemHeight As Integer = 30
        Public Property ItemHeightOffset As Integer = 0
        Public Property TimeDistance As Integer = 60
        Public Property SchedScrollValue As Integer = 0
        Public ReadOnly Property UndoHistory As New List(Of dbiHistoryItem)
        Public ReadOnly Property RedoHistory As New List(Of dbiHistoryItem)

        ' Held only.
        Public Property SnapToDivisions As enumSnapToDivisions
        Public Property GuideLinePosition As enumGuideLinePosition
        Public Property TimeBarForeground As Brush
        Public Property BarSelectForeground As Brush
        Public Property TimeBarTextWrap As Boolean
        Public Property TextIntoView As Boolean
        Public Property ImageIntoView As enumImageIntoView

        Public Property EditMode As enumEditMode
            Get
                Return _editMode
            End Get
            Set(value As enumEditMode)
                If value <> _editMode Then
                    _editMode = value
                    _linkFrom = Nothing
                    RaiseEvent EditModeChanged(Me, New EditModeChangedEventArgs With {.EditMode = value})
                End If
            End Set
        End Property

#End Region

#Region "Events"

        Public Event FirstDraw As EventHandler(Of FirstDrawEventArgs)
        Public Event AfterTimeBarInserted As EventHandler(Of AfterTimeBarInsertedEventArgs)
        Public Event AfterTimeBarSized As EventHandler(Of AfterTimeBarSizedEventArgs)
        Public Event AfterTimeBarMoved As EventHandler(Of AfterTimeBarMovedEventArgs)
        Public Event AfterTimeBarRemoved As EventHandler(Of AfterTimeBarRemovedEventArgs)
        Public Event TimeBarClick As EventHandler(Of TimeBarClickEventArgs)
        Public Event NoteClick As EventHandler(Of NoteClickEventArgs)
        Public Event GuideLineClick As EventHandler(Of GuideLineClickEventArgs)
        Public Event EditModeChanged As EventHandler(Of EditModeChangedEventArgs)
        Public Event HistoryChange As EventHandler(Of HistoryChangeEventArgs)
        Public Event ValuePoint As EventHandler(Of ValuePointEventArgs)
        Public Event ScheduleMouseMove As EventHandler(Of ScheduleMouseMoveEventArgs)

#End Region

#Region "Methods"

        Public Sub Invalidate()
            InvalidateVisual()
        End Sub

        Public Function SelectedTimeBars() As List(Of dbiTimeBarItem)
            Return New List(Of dbiTimeBarItem)(_selected)
        End Function

        Public Sub Undo()
            StepHistory(UndoHistory, RedoHistory, False)
        End Sub

        Public Sub Redo()
            StepHistory(RedoHistory, UndoHistory, True)
        End Sub

        ''' <summary>Moves the bar first in its row, so it is drawn behind the others.</summary>
        Public Sub BarToBack(bar As dbiTimeBarItem)
            Dim row As dbiListItem = RowOf(bar)
            If row IsNot Nothing Then row.TimeBars.Move(row.TimeBars.IndexOf(bar), 0)
        End Sub

        Public Function ScheduleAreaAt(point As Point) As enumScheduleArea
            If point.X < 0 OrElse point.Y < 0 OrElse point.X > ActualWidth OrElse point.Y > ActualHeight Then Return enumScheduleArea.None
            If point.Y < HeaderHeight Then Return enumScheduleArea.Ruler
            If point.X < ListWidth Then Return enumScheduleArea.List
            If point.X >= GridLeft Then Return enumScheduleArea.ScheduleGrid
            Return enumScheduleArea.None
        End Function

        Public Function ListItemAt(point As Point) As dbiListItem
            Dim index As Integer = RowIndexAt(point)
            Dim shown As List(Of dbiListItem) = Rows()
            Return If(index >= 0 AndAlso index < shown.Count, shown(index), Nothing)
        End Function

        ''' <summary>The visible bars of the row at the point that span its time, topmost first; only
        ''' the topmost unless all is True.</summary>
        Public Function TimeBarsAt(point As Point, Optional all As Boolean = False) As List(Of dbiTimeBarItem)
            Dim found As New List(Of dbiTimeBarItem)
            Dim row As dbiListItem = ListItemAt(point)
            If row IsNot Nothing AndAlso ScheduleAreaAt(point) = enumScheduleArea.ScheduleGrid Then
                For Each bar As dbiTimeBarItem In row.TimeBars
                    If bar.Visible AndAlso XOf(bar.Start) <= point.X AndAlso point.X <= XOf(bar.End) Then found.Insert(0, bar)
                Next
            End If
            If Not all AndAlso found.Count > 1 Then found.RemoveRange(1, found.Count - 1)
            Return found
        End Function

        Public Function NotesAt(point As Point) As List(Of dbiScheduleNote)
            Dim found As New List(Of dbiScheduleNote)
            Dim row As dbiListItem = ListItemAt(point)
            If row IsNot Nothing Then
                For Each note As dbiScheduleNote In row.Notes
                    If NoteRect(note, RowIndexAt(point)).Contains(point) Then found.Add(note)
                Next
            End If
            Return found
        End Function

        ''' <summary>The time at x, counted from the grid's left edge.</summary>
        Public Function DateTimeAt(x As Integer) As Date
            Dim time As Date
            ScheduleAt(x, time)
            Return time
        End Function

#End Region

#Region "Layout"

        Private ReadOnly Property RowHeight As Double
            Get
                Return ListItemHeight + ItemHeightOffset
            End Get
        End Property

        Private ReadOnly Property GridLeft As Double
            Get
                Return ListWidth + SplitterBarWidth
            End Get
        End Property

        ''' <summary>The rows shown: the top-level items and, under an expanded item, its children.</summary>
        Private Function Rows() As List(Of dbiListItem)
            Dim shown As New List(Of dbiListItem)
            AddRows(Items, shown)
            Return shown
        End Function

        Private Shared Sub AddRows(items As dbiListItemCollection, shown As List(Of dbiListItem))
            For Each item As dbiListItem In items
                shown.Add(item)
                If item.Expanded Then AddRows(item.Items, shown)
            Next
        End Sub

        Private Shared Iterator Function AllItems(items As dbiListItemCollection) As IEnumerable(Of dbiListItem)
            For Each item As dbiListItem In items
                Yield item
                For Each child As dbiListItem In AllItems(item.Items)
                    Yield child
                Next
            Next
        End Function

        Private Function RowOf(bar As dbiTimeBarItem) As dbiListItem
            Return AllItems(Items).FirstOrDefault(Function(row) row.TimeBars.Contains(bar))
        End Function

        Private Function RowIndexAt(point As Point) As Integer
            If point.Y < HeaderHeight Then Return -1
            Return CInt(Math.Floor((point.Y - HeaderHeight) / RowHeight)) + _firstRow
        End Function

        Private Function RowTop(index As Integer) As Double
            Return HeaderHeight + (index - _firstRow) * RowHeight
        End Function

        Private Function SpanWidth(schedule As dbiScheduleObject) As Double
            Return Math.Max(0, (schedule.End - schedule.Start).TotalHours / schedule.UnitHours * TimeDistance)
        End Function

        ''' <summary>The x of the schedules' left edge, less what is scrolled off.</summary>
        Private ReadOnly Property TimeLeft As Double
            Get
                Return GridLeft - SchedScrollValue * TimeDistance
            End Get
        End Property

        ''' <summary>The x of a time; a time between or beyond the schedules falls on the nearest edge.</summary>
        Private Function XOf(time As Date) As Double
            Dim x As Double = TimeLeft
            For Each schedule As dbiScheduleObject In Schedules
                If time < schedule.Start Then Return x
                If time <= schedule.End Then Return x + (time - schedule.Start).TotalHours / schedule.UnitHours * TimeDistance
                x += SpanWidth(schedule)
            Next
            Return x
        End Function

        ''' <summary>The schedule laid out at x (from the grid's left edge) and the time there; past the
        ''' last schedule, its time runs on.</summary>
        Private Function ScheduleAt(x As Double, ByRef time As Date) As dbiScheduleObject
            x += SchedScrollValue * TimeDistance
            For i As Integer = 0 To Schedules.Count - 1
                Dim schedule As dbiScheduleObject = Schedules(i)
                If x <= SpanWidth(schedule) OrElse i = Schedules.Count - 1 Then
                    time = schedule.Start.AddHours(x / TimeDistance * schedule.UnitHours)
                    Return schedule
                End If
                x -= SpanWidth(schedule)
            Next
            Return Nothing
        End Function

        Private Function BarRect(bar As dbiTimeBarItem, rowIndex As Integer) As Rect
            Dim x1 As Double = XOf(bar.Start)
            Dim height As Double = If(bar.Height > 0, bar.Height, Math.Max(0, RowHeight - 4))
            Return New Rect(x1, RowTop(rowIndex) + bar.VerticalOffset, Math.Max(0, XOf(bar.End) - x1), height)
        End Function

        Private Function NoteRect(note As dbiScheduleNote, rowIndex As Integer) As Rect
            Return New Rect(XOf(note.NoteTime), RowTop(rowIndex) + 2, 10, 10)
        End Function

#End Region

#Region "Drawing"

        Private Shared Sub ModelReplaced(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            CType(d, dbiScheduleWPF).InvalidateVisual()
        End Sub

        ''' <summary>Redraws when a collection that was drawn changes.</summary>
        Private Sub Watch(collection As INotifyCollectionChanged)
            RemoveHandler collection.CollectionChanged, AddressOf ModelChanged
            AddHandler collection.CollectionChanged, AddressOf ModelChanged
        End Sub

        Private Sub ModelChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
            InvalidateVisual()
        End Sub

        ''' <summary>Draws the text and returns its width.</summary>
        Private Function DrawText(dc As DrawingContext, text As String, x As Double, y As Double) As Double
            If String.IsNullOrEmpty(text) Then Return 0
            Dim formatted As New FormattedText(text, CultureInfo.CurrentCulture, FlowDirection.LeftToRight, New Typeface(FontFamily, FontStyle, FontWeight, FontStretch), FontSize, Brushes.Black, VisualTreeHelper.GetDpi(Me).PixelsPerDip)
            dc.DrawText(formatted, New Point(x, y))
            Return formatted.Width
        End Function

        Protected Overrides Sub OnRender(dc As DrawingContext)
            If Not _firstDrawn Then
                _firstDrawn = True
                RaiseEvent FirstDraw(Me, New FirstDrawEventArgs)
            End If
            Dim width As Double = ActualWidth, height As Double = ActualHeight
            Dim pen As New Pen(Brushes.LightGray, 1)
            Dim shown As List(Of dbiListItem) = Rows()
            Watch(Items)
            Watch(Schedules)
            Watch(ListColumns)
            Watch(CustomAreas)
            Watch(Links)
            dc.DrawRectangle(Brushes.White, Nothing, New Rect(0, 0, width, height))

            ' The grid: ruler, custom areas, guide lines, bars, notes and links.
            dc.PushClip(New RectangleGeometry(New Rect(GridLeft, 0, Math.Max(0, width - GridLeft), height)))
            DrawRuler(dc, pen)
            For Each area As dbiCustomArea In CustomAreas
                Dim x1 As Double = XOf(area.Start)
                dc.DrawRectangle(If(area.DeadZone, Brushes.DarkGray, Brushes.LightGray), Nothing, New Rect(x1, HeaderHeight, Math.Max(0, XOf(area.End) - x1), Math.Max(0, height - HeaderHeight)))
            Next
            For Each schedule As dbiScheduleObject In Schedules
                Watch(schedule.GuideLines)
                For Each line As dbiGuideLine In schedule.GuideLines
                    Dim x As Double = XOf(line.LineTime)
                    dc.DrawLine(New Pen(If(line.Stroke, Brushes.Black), line.StrokeThickness), New Point(x, HeaderHeight), New Point(x, height))
                Next
            Next
            Dim drawn As New Dictionary(Of dbiTimeBarItem, Rect)
            For i As Integer = _firstRow To shown.Count - 1
                Dim row As dbiListItem = shown(i)
                Watch(row.Items)
                Watch(row.TimeBars)
                Watch(row.Notes)
                dc.DrawLine(pen, New Point(0, RowTop(i + 1)), New Point(width, RowTop(i + 1)))
                For Each bar As dbiTimeBarItem In row.TimeBars
                    If Not bar.Visible Then Continue For
                    Dim rect As Rect = BarRect(bar, i)
                    drawn(bar) = rect
                    dc.DrawRectangle(If(bar.Background, Brushes.SteelBlue), If(_selected.Contains(bar), New Pen(Brushes.Red, 2), Nothing), rect)
                    dc.PushClip(New RectangleGeometry(rect))
                    DrawText(dc, bar.Text, rect.X + 2, rect.Y + 1)
                    dc.Pop()
                Next
                For Each note As dbiScheduleNote In row.Notes
                    dc.DrawRectangle(Brushes.Yellow, New Pen(Brushes.Black, 1), NoteRect(note, i))
                Next
            Next
            For Each link As dbiLinkItem In Links
                Dim fromRect, toRect As Rect
                If drawn.TryGetValue(link.TimeBarFrom, fromRect) AndAlso drawn.TryGetValue(link.TimeBarTo, toRect) Then
                    dc.DrawLine(New Pen(If(link.Stroke, Brushes.Black), 1), New Point(fromRect.Right, fromRect.Top + fromRect.Height / 2), New Point(toRect.Left, toRect.Top + toRect.Height / 2))
                End If
            Next
            dc.Pop()

            ' The list: column headers, then each row's cells under its columns, or its first cell.
            dc.PushClip(New RectangleGeometry(New Rect(0, 0, ListWidth, height)))
            Dim left As Double = 0
            For Each column As dbiColumnItem In ListColumns
                DrawText(dc, column.Text, left + 2, 2)
                left += column.Width
            Next
            For i As Integer = _firstRow To shown.Count - 1
                Dim row As dbiListItem = shown(i)
                Dim indent As Double = 0
                Dim parent As dbiListItem = row.Parent
                While parent IsNot Nothing
                    indent += 10
                    parent = parent.Parent
                End While
                If ListColumns.Count = 0 Then
                    DrawText(dc, row.Cells(0).Text, indent + 2, RowTop(i) + 2)
                Else
                    left = 0
                    For c As Integer = 0 To Math.Min(ListColumns.Count, row.Cells.Count) - 1
                        DrawText(dc, row.Cells(c).Text, left + If(c = 0, indent, 0) + 2, RowTop(i) + 2)
                        left += ListColumns(c).Width
                    Next
                End If
            Next
            dc.Pop()
            dc.DrawRectangle(Brushes.Gray, Nothing, New Rect(ListWidth, 0, SplitterBarWidth, height))
            dc.DrawLine(pen, New Point(0, HeaderHeight), New Point(width, HeaderHeight))
        End Sub

        ''' <summary>One label per unit of each schedule (per week, month or quarter on the Years
        ''' scale), each offered to ValuePoint before it is drawn, with RulerDivisions ticks. A label
        ''' whose text would overlap the text drawn before it keeps its tick but not its text.</summary>
        Private Sub DrawRuler(dc As DrawingContext, pen As Pen)
            Dim left As Double = TimeLeft
            Dim textRight As Double = Double.NegativeInfinity
            For Each schedule As dbiScheduleObject In Schedules
                Dim time As Date = schedule.Start
                While time < schedule.End
                    Dim nextTime As Date = NextLabel(schedule, time)
                    Dim x1 As Double = left + (time - schedule.Start).TotalHours / schedule.UnitHours * TimeDistance
                    Dim x2 As Double = left + (nextTime - schedule.Start).TotalHours / schedule.UnitHours * TimeDistance
                    If x1 > ActualWidth Then Exit While
                    If x2 >= GridLeft Then
                        Dim label As ValuePointEventArgs = RulerLabel(schedule, time)
                        RaiseEvent ValuePoint(Me, label)
                        dc.DrawLine(pen, New Point(x1, 0), New Point(x1, HeaderHeight))
                        For d As Integer = 1 To schedule.RulerDivisions - 1
                            Dim x As Double = x1 + (x2 - x1) * d / schedule.RulerDivisions
                            dc.DrawLine(pen, New Point(x, HeaderHeight - 5), New Point(x, HeaderHeight))
                        Next
                        If x1 + 2 >= textRight Then textRight = x1 + 2 + DrawText(dc, label.Text, x1 + 2, 2)
                    End If
                    time = nextTime
                End While
                left += SpanWidth(schedule)
            Next
        End Sub

        Private Shared Function NextLabel(schedule As dbiScheduleObject, time As Date) As Date
            If schedule.TimeType = enumTimeType.Hours Then Return time.AddHours(1)
            If schedule.TimeType <> enumTimeType.Years Then Return time.AddDays(1)
            Select Case schedule.YearFormat
                Case enumYearFormat.Months
                    Return New Date(time.Year, time.Month, 1).AddMonths(1)
                Case enumYearFormat.Quarters
                    Return New Date(time.Year, (time.Month - 1) \ 3 * 3 + 1, 1).AddMonths(3)
                Case Else
                    Return time.AddDays(7)
            End Select
        End Function

        Private Shared Function RulerLabel(schedule As dbiScheduleObject, time As Date) As ValuePointEventArgs
            Select Case schedule.TimeType
                Case enumTimeType.Hours
                    Return New ValuePointEventArgs With {.Value = time.Hour, .Text = time.ToString(schedule.TimeFormat)}
                Case enumTimeType.Years
                    Select Case schedule.YearFormat
                        Case enumYearFormat.Months
                            Return New ValuePointEventArgs With {.Value = time.Month, .Text = time.ToString("MMMM")}
                        Case enumYearFormat.Quarters
                            Dim quarter As Integer = (time.Month - 1) \ 3 + 1
                            Return New ValuePointEventArgs With {.Value = quarter, .Text = "Q" & quarter}
                        Case Else
                            Dim week As Integer = CultureInfo.CurrentCulture.Calendar.GetWeekOfYear(time, CalendarWeekRule.FirstDay, DayOfWeek.Monday)
                            Return New ValuePointEventArgs With {.Value = week, .Text = time.ToString(schedule.DateFormat)}
                    End Select
                Case Else
                    Return New ValuePointEventArgs With {.Value = time.Day, .Text = time.ToString(schedule.DateFormat)}
            End Select
        End Function

#End Region

#Region "Gestures"

        Private Sub RedrawTimer_Tick(sender As Object, e As EventArgs) Handles _redrawTimer.Tick
            InvalidateVisual()
        End Sub

        ''' <summary>One step a notch: over the list the rows, elsewhere the time axis by one unit.</summary>
        Protected Overrides Sub OnMouseWheel(e As MouseWheelEventArgs)
            MyBase.OnMouseWheel(e)
            Dim notches As Integer = e.Delta \ 120
            If ScheduleAreaAt(e.GetPosition(Me)) = enumScheduleArea.List Then
                _firstRow = Math.Max(0, Math.Min(Rows().Count - 1, _firstRow - notches))
            Else
                SchedScrollValue = Math.Max(0, SchedScrollValue - notches)
            End If
            e.Handled = True
            InvalidateVisual()
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            RaiseEvent ScheduleMouseMove(Me, New ScheduleMouseMoveEventArgs With {.Position = e.GetPosition(Me)})
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseButtonEventArgs)
            MyBase.OnMouseDown(e)
            Focus()
            Dim p As Point = e.GetPosition(Me)
            _downPoint = p
            _gesture = Gesture.None
            Dim area As enumScheduleArea = ScheduleAreaAt(p)
            Dim row As dbiListItem = ListItemAt(p)
            Dim bar As dbiTimeBarItem = TimeBarsAt(p).FirstOrDefault()
            Dim note As dbiScheduleNote = NotesAt(p).LastOrDefault()
            If bar IsNot Nothing Then RaiseEvent TimeBarClick(Me, New TimeBarClickEventArgs With {.TimeBarItem = bar, .Button = e.ChangedButton, .MouseEvent = e})
            If note IsNot Nothing Then RaiseEvent NoteClick(Me, New NoteClickEventArgs With {.ScheduleNote = note, .ListItem = row, .Button = e.ChangedButton, .MouseEvent = e})
            If e.ChangedButton <> MouseButton.Left OrElse e.ClickCount > 1 Then Return

            ' None is no special mode: it acts as Normal.
            Dim mode As enumEditMode = If(EditMode = enumEditMode.None, enumEditMode.Normal, EditMode)
            Select Case mode
                Case enumEditMode.Normal, enumEditMode.EditTimebarSize, enumEditMode.MoveTimebars
                    If area <> enumScheduleArea.ScheduleGrid Then Exit Select
                    If bar IsNot Nothing Then
                        If mode = enumEditMode.Normal Then
                            _selected.Clear()
                            _selected.Add(bar)
                        End If
                        If bar.Locked Then Exit Select
                        If mode <> enumEditMode.MoveTimebars AndAlso p.X >= XOf(bar.End) - 4 Then
                            _gesture = Gesture.Size
                        ElseIf mode <> enumEditMode.EditTimebarSize Then
                            _gesture = Gesture.Move
                        End If
                        _dragBar = bar
                        _dragRow = row
                    ElseIf mode = enumEditMode.Normal Then
                        _selected.Clear()
                        If row Is Nothing OrElse Not (row.ReadOnly OrElse row.Header) Then _gesture = Gesture.Insert
                    End If
                Case enumEditMode.Select
                    If bar IsNot Nothing AndAlso Not _selected.Remove(bar) Then _selected.Add(bar)
                Case enumEditMode.GuideLine
                    If area = enumScheduleArea.ScheduleGrid Then ClickGuideLine(p)
                Case enumEditMode.EditLinkActive
                    If bar Is Nothing Then Exit Select
                    If _linkFrom Is Nothing OrElse _linkFrom Is bar Then
                        _linkFrom = bar
                    Else
                        Dim link As dbiLinkItem = Links.Add(_linkFrom, bar)
                        Record(New dbiHistoryItem With {.ActionType = dbiHistoryItem.enumActionType.CreateLink, .ListItem = RowOf(_linkFrom), .Link = link})
                        _linkFrom = Nothing
                    End If
                Case enumEditMode.EditLinkDeActive
                    If bar Is Nothing Then Exit Select
                    Dim removed As New List(Of dbiHistoryItem)
                    For Each link As dbiLinkItem In Links.Where(Function(l) l.TimeBarFrom Is bar OrElse l.TimeBarTo Is bar).ToList()
                        Links.Remove(link)
                        removed.Add(New dbiHistoryItem With {.ActionType = dbiHistoryItem.enumActionType.DeleteLink, .ListItem = row, .Link = link})
                    Next
                    If removed.Count > 0 Then Record(removed.ToArray())
                Case enumEditMode.MoveListItems
                    If area = enumScheduleArea.List AndAlso row IsNot Nothing Then
                        _gesture = Gesture.MoveRow
                        _dragRow = row
                    End If
            End Select
            If _gesture <> Gesture.None Then CaptureMouse()
            InvalidateVisual()
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseButtonEventArgs)
            MyBase.OnMouseUp(e)
            If e.ChangedButton <> MouseButton.Left OrElse _gesture = Gesture.None Then Return
            Dim done As Gesture = _gesture
            _gesture = Gesture.None
            ReleaseMouseCapture()
            Dim p As Point = e.GetPosition(Me)
            ' A press and release on one spot is a click, not a drag.
            If Math.Abs(p.X - _downPoint.X) < 3 AndAlso Math.Abs(p.Y - _downPoint.Y) < 3 Then Return
            Select Case done
                Case Gesture.Insert
                    InsertBar(p)
                Case Gesture.Move
                    MoveBar(p)
                Case Gesture.Size
                    Dim newEnd As Date = DateTimeAt(CInt(p.X - GridLeft))
                    If newEnd > _dragBar.Start Then
                        Dim h As dbiHistoryItem = BarHistory(dbiHistoryItem.enumActionType.SizeTimeBar, _dragRow, _dragBar)
                        h.NewEnd = newEnd
                        Apply(h, True)
                        RaiseEvent AfterTimeBarSized(Me, New AfterTimeBarSizedEventArgs With {.TimeBarItem = _dragBar, .ListItem = _dragRow})
                        Record(h)
                    End If
                Case Gesture.MoveRow
                    Dim target As dbiListItem = ListItemAt(p)
                    If target IsNot Nothing AndAlso target IsNot _dragRow AndAlso target.Parent Is _dragRow.Parent Then
                        Dim siblings As dbiListItemCollection = If(_dragRow.Parent Is Nothing, Items, _dragRow.Parent.Items)
                        Dim h As New dbiHistoryItem With {.ActionType = dbiHistoryItem.enumActionType.MoveListItem, .ListItem = _dragRow, .Rows = siblings,
                                                          .FromIndex = siblings.IndexOf(_dragRow), .ToIndex = siblings.IndexOf(target)}
                        Apply(h, True)
                        Record(h)
                    End If
            End Select
            InvalidateVisual()
        End Sub

        ''' <summary>Delete removes the selected bars, in any mode.</summary>
        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.Key <> Key.Delete Then Return
            Dim removed As New List(Of dbiHistoryItem)
            For Each bar As dbiTimeBarItem In _selected
                Dim row As dbiListItem = RowOf(bar)
                If row Is Nothing Then Continue For
                Dim h As dbiHistoryItem = BarHistory(dbiHistoryItem.enumActionType.DeleteListItem, row, bar)
                Apply(h, True)
                removed.Add(h)
                RaiseEvent AfterTimeBarRemoved(Me, New AfterTimeBarRemovedEventArgs With {.TimeBarItem = bar, .ListItem = row})
            Next
            _selected.Clear()
            If removed.Count > 0 Then Record(removed.ToArray())
            InvalidateVisual()
        End Sub

        ''' <summary>A drag on empty grid makes a bar in the row where it began; below the last row,
        ''' empty items are added down to it.</summary>
        Private Sub InsertBar(p As Point)
            Dim start As Date = DateTimeAt(CInt(Math.Min(p.X, _downPoint.X) - GridLeft))
            Dim [end] As Date = DateTimeAt(CInt(Math.Max(p.X, _downPoint.X) - GridLeft))
            If [end] <= start Then Return
            Dim index As Integer = RowIndexAt(_downPoint)
            For i As Integer = Rows().Count To index
                Items.Add(New dbiListItem())
            Next
            Dim row As dbiListItem = Rows()(index)
            Dim h As dbiHistoryItem = BarHistory(dbiHistoryItem.enumActionType.CreateListItem, row, New dbiTimeBarItem(start, [end]))
            Apply(h, True)
            RaiseEvent AfterTimeBarInserted(Me, New AfterTimeBarInsertedEventArgs With {.TimeBarItem = h.TimeBar, .ListItem = row})
            Record(h)
        End Sub

        ''' <summary>Shifts the bar by the time dragged and moves it to the row it is dropped on; a
        ''' read-only or header row keeps no bar, so the bar stays in its own row. Dropped outside the
        ''' rows, the bar stays as it was.</summary>
        Private Sub MoveBar(p As Point)
            Dim target As dbiListItem = ListItemAt(p)
            Dim args As New AfterTimeBarMovedEventArgs With {.TimeBarItem = _dragBar, .ListItemFrom = _dragRow, .ListItemTo = target}
            If target Is Nothing Then
                RaiseEvent AfterTimeBarMoved(Me, args)
                Return
            End If
            If target.ReadOnly OrElse target.Header Then args.ListItemTo = _dragRow
            Dim shift As TimeSpan = DateTimeAt(CInt(p.X - GridLeft)) - DateTimeAt(CInt(_downPoint.X - GridLeft))
            Dim h As dbiHistoryItem = BarHistory(dbiHistoryItem.enumActionType.MoveListItem, _dragRow, _dragBar)
            h.NewStart = h.OldStart + shift
            h.NewEnd = h.OldEnd + shift
            h.ToItem = args.ListItemTo
            Apply(h, True)
            RaiseEvent AfterTimeBarMoved(Me, args)
            Record(h)
        End Sub

        ''' <summary>A click on a guide line reports it; elsewhere a new line is added at that time to
        ''' the schedule there.</summary>
        Private Sub ClickGuideLine(p As Point)
            For Each schedule As dbiScheduleObject In Schedules
                For Each line As dbiGuideLine In schedule.GuideLines
                    If Math.Abs(XOf(line.LineTime) - p.X) <= 3 Then
                        RaiseEvent GuideLineClick(Me, New GuideLineClickEventArgs With {.GuideLine = line, .NewGuideLine = False})
                        Return
                    End If
                Next
            Next
            Dim time As Date
            Dim target As dbiScheduleObject = ScheduleAt(p.X - GridLeft, time)
            If target Is Nothing Then Return
            Dim added As New dbiGuideLine With {.LineTime = time}
            target.GuideLines.Add(added)
            RaiseEvent GuideLineClick(Me, New GuideLineClickEventArgs With {.GuideLine = added, .NewGuideLine = True})
        End Sub

#End Region

#Region "History"

        ''' <summary>A history item for a bar in a row, holding its times as they are now.</summary>
        Private Shared Function BarHistory(action As dbiHistoryItem.enumActionType, row As dbiListItem, bar As dbiTimeBarItem) As dbiHistoryItem
            Return New dbiHistoryItem With {.ActionType = action, .ListItem = row, .TimeBar = bar, .FromItem = row, .ToItem = row,
                                            .OldStart = bar.Start, .OldEnd = bar.End, .NewStart = bar.Start, .NewEnd = bar.End}
        End Function

        ''' <summary>Adds one edit gesture to the undo history as a new group and clears the redo
        ''' history.</summary>
        Private Sub Record(ParamArray items As dbiHistoryItem())
            _group += 1
            For Each h As dbiHistoryItem In items
                h.Group = _group
                UndoHistory.Add(h)
            Next
            RedoHistory.Clear()
            RaiseEvent HistoryChange(Me, New HistoryChangeEventArgs)
        End Sub

        ''' <summary>Takes the last group off one history, reverses it (Undo) or does it again
        ''' (Redo), and puts it on the other.</summary>
        Private Sub StepHistory(source As List(Of dbiHistoryItem), target As List(Of dbiHistoryItem), forward As Boolean)
            If source.Count = 0 Then Return
            Dim group As Integer = source(source.Count - 1).Group
            Dim first As Integer = source.FindLastIndex(Function(h) h.Group <> group) + 1
            Dim items As List(Of dbiHistoryItem) = source.GetRange(first, source.Count - first)
            source.RemoveRange(first, items.Count)
            For i As Integer = 0 To items.Count - 1
                Apply(items(If(forward, i, items.Count - 1 - i)), forward)
            Next
            target.AddRange(items)
            RaiseEvent HistoryChange(Me, New HistoryChangeEventArgs)
            InvalidateVisual()
        End Sub

        ''' <summary>Does a history item (forward) or reverses it.</summary>
        Private Sub Apply(h As dbiHistoryItem, forward As Boolean)
            Select Case h.ActionType
                Case dbiHistoryItem.enumActionType.CreateListItem, dbiHistoryItem.enumActionType.DeleteListItem
                    If forward = (h.ActionType = dbiHistoryItem.enumActionType.CreateListItem) Then
                        h.ListItem.TimeBars.Add(h.TimeBar)
                    Else
                        h.ListItem.TimeBars.Remove(h.TimeBar)
                    End If
                Case dbiHistoryItem.enumActionType.CreateLink, dbiHistoryItem.enumActionType.DeleteLink
                    If forward = (h.ActionType = dbiHistoryItem.enumActionType.CreateLink) Then
                        Links.Add(h.Link)
                    Else
                        Links.Remove(h.Link)
                    End If
                Case Else
                    If h.Rows IsNot Nothing Then
                        h.Rows.Move(If(forward, h.FromIndex, h.ToIndex), If(forward, h.ToIndex, h.FromIndex))
                        Return
                    End If
                    h.TimeBar.Start = If(forward, h.NewStart, h.OldStart)
                    h.TimeBar.End = If(forward, h.NewEnd, h.OldEnd)
                    Dim fromRow As dbiListItem = If(forward, h.FromItem, h.ToItem)
                    Dim toRow As dbiListItem = If(forward, h.ToItem, h.FromItem)
                    If fromRow IsNot toRow Then
                        fromRow.TimeBars.Remove(h.TimeBar)
                        toRow.TimeBars.Add(h.TimeBar)
                    End If
            End Select
        End Sub

#End Region

    End Class

End Namespace
