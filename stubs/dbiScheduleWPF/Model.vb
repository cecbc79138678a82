' Stand-in for the third-party schedule control: the rows, columns, schedules, bars, notes, guide
' lines, custom areas, links and history items that the parts build, and their collections.
Namespace Dbi.WpfControl.dbiSchedule

    Public Class dbiListCell
        Public Sub New(text As String)
            Me.Text = text
        End Sub
        Public Property Text As String
    End Class

    Public Class dbiListItem
        Private _parent As dbiListItem
        ''' <summary>Children of a collapsed item are not shown.</summary>
        Friend Expanded As Boolean

        Public Sub New()
            Me.New("")
        End Sub

        Public Sub New(text As String)
            Cells.Add(New dbiListCell(text))
            Items = New dbiListItemCollection With {.Owner = Me}
        End Sub

        Public ReadOnly Property Cells As New List(Of dbiListCell)
        Public Property [ReadOnly] As Boolean
        Public Property Header As Boolean
        Public ReadOnly Property Items As dbiListItemCollection
        Public ReadOnly Property TimeBars As New dbiTimeBarItemCollection
        Public ReadOnly Property Notes As New dbiScheduleNoteCollection

        Public Property Parent As dbiListItem
            Get
                Return _parent
            End Get
            Friend Set(value As dbiListItem)
                _parent = value
            End Set
        End Property

        Public Sub Expand()
            Expanded = True
        End Sub

        Public Sub ExpandAll()
            Expanded = True
            For Each child As dbiListItem In Items
                child.ExpandAll()
            Next
        End Sub
    End Class

    Public Class dbiListItemCollection
        Inherits ObservableCollection(Of dbiListItem)

        ''' <summary>The item whose children these are; Nothing for the top level.</summary>
        Friend Owner As dbiListItem

        Protected Overrides Sub InsertItem(index As Integer, item As dbiListItem)
            item.Parent = Owner
            MyBase.InsertItem(index, item)
        End Sub

        Protected Overrides Sub SetItem(index As Integer, item As dbiListItem)
            Me(index).Parent = Nothing
            item.Parent = Owner
            MyBase.SetItem(index, item)
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Me(index).Parent = Nothing
            MyBase.RemoveItem(index)
        End Sub

        Protected Overrides Sub ClearItems()
            For Each item As dbiListItem In Me
                item.Parent = Nothing
            Next
            MyBase.ClearItems()
        End Sub
    End Class

    Public Class dbiTimeBarItemCollection
        Inherits ObservableCollection(Of dbiTimeBarItem)
    End Class

    Public Class dbiColumnItemCollection
        Inherits ObservableCollection(Of dbiColumnItem)
    End Class

    Public Class dbiScheduleObjectCollection
        Inherits ObservableCollection(Of dbiScheduleObject)

        ''' <summary>The control's default schedule, which the first schedule added replaces.</summary>
        Friend DefaultSchedule As dbiScheduleObject

        Protected Overrides Sub InsertItem(index As Integer, item As dbiScheduleObject)
            If Count = 1 AndAlso Me(0) Is DefaultSchedule Then
                SetItem(0, item)
            Else
                MyBase.InsertItem(index, item)
            End If
        End Sub
    End Class

    Public Class dbiCustomAreaCollection
        Inherits ObservableCollection(Of dbiCustomArea)
    End Class

    Public Class dbiScheduleNoteCollection
        Inherits ObservableCollection(Of dbiScheduleNote)
    End Class

    Public Class dbiGuideLineCollection
        Inherits ObservableCollection(Of dbiGuideLine)
    End Class

    Public Class dbiLinkItemCollection
        Inherits ObservableCollection(Of dbiLinkItem)

        Public Overloads Function Add(fromBar As dbiTimeBarItem, toBar As dbiTimeBarItem) As dbiLinkItem
            Dim link As New dbiLinkItem With {.TimeBarFrom = fromBar, .TimeBarTo = toBar}
            Add(link)
            Return link
        End Function
    End Class

    Public Class dbiColumnItem
        Friend Text As String
        Friend Width As Double

        Public Sub New(text As String, width As Double)
            Me.Text = text
            Me.Width = width
        End Sub

        ' Held only.
        Public Property TextAlign As enumAlignment
        Public Property ListTextAlign As enumAlignment
    End Class

    Public Class dbiScheduleObject
        Private _timeType As enumTimeType?

        Public Property Start As Date
        Public Property [End] As Date

        ''' <summary>While never set: Days for a span of more than two days, else Hours.</summary>
        Public Property TimeType As enumTimeType
            Get
                Return If(_timeType, If(([End] - Start).TotalDays > 2, enumTimeType.Days, enumTimeType.Hours))
            End Get
            Set(value As enumTimeType)
                _timeType = value
            End Set
        End Property

        Public Property RulerDivisions As Integer
        Public Property DateFormat As String = "d"
        Public Property TimeFormat As String = "t"
        Public ReadOnly Property GuideLines As New dbiGuideLineCollection

        ' Held only.
        Public Property RulerAlign As enumRulerAlign
        Public Property RulerTextOffset As Point
        Public Property DisplayDays As Boolean
        Public Property DisplayTimeLines As Boolean
        Public Property DisplayTimeBarDates As Boolean
        Public Property LineMaxSize As Integer
        Public Property MonthFormat As enumMonthFormat
        Public Property YearFormat As enumYearFormat
        Public Property MajorTimeLine As Boolean
        Public Property MajorTimeLineRuler As Boolean
        Public Property MajorTimeLineSched As Boolean
        Public Property MajorSchedStroke As Brush

        ''' <summary>Hours in one unit of the time axis: an hour on the Hours scale, else a day.</summary>
        Friend ReadOnly Property UnitHours As Double
            Get
                Return If(TimeType = enumTimeType.Hours, 1, 24)
            End Get
        End Property
    End Class

    Public Class dbiTimeBarItem
        Public Sub New()
        End Sub

        Public Sub New(start As Date, [end] As Date)
            Me.Start = start
            Me.End = [end]
        End Sub

        Public Sub New(start As Date, [end] As Date, text As String)
            Me.New(start, [end])
            Me.Text = text
        End Sub

        Public Property Start As Date
        Public Property [End] As Date
        Public Property Text As String = ""
        Public Property Visible As Boolean = True
        Public Property Background As Brush
        Public Property Height As Integer
        Public Property VerticalOffset As Integer
        Public Property Data As Object
        Public Property Locked As Boolean

        ' Held only.
        Public Property TextAlign As enumBarTextAlign
        Public Property PercentValue As Integer
        Public Property PercentHeight As Integer
        Public Property OverlapStroke As Brush
        Public Property StartImage As Integer
        Public Property EndImage As Integer
    End Class

    Public Class dbiGuideLine
        Public Property LineTime As Date
        Public Property Stroke As Brush
        Public Property StrokeThickness As Double = 1
        ' Held only.
        Public Property ImageIndex As Integer
    End Class

    Public Class dbiScheduleNote
        Public Sub New()
        End Sub

        Public Sub New(text As String, noteTime As Date)
            Me.Text = text
            Me.NoteTime = noteTime
        End Sub

        Public Property Text As String = ""
        Public Property NoteTime As Date
        Public Property Tag As Object

        ' Held only.
        Public Property Locked As Boolean
        Public Property ImageIndex As Integer
        Public Property ImageAlignment As enumImageAlignment
    End Class

    Public Class dbiCustomArea
        Public Sub New()
        End Sub

        Public Sub New(start As Date, [end] As Date, deadZone As Boolean)
            Me.Start = start
            Me.End = [end]
            Me.DeadZone = deadZone
        End Sub

        Public Property Start As Date
        Public Property [End] As Date
        Public Property DeadZone As Boolean
    End Class

    Public Class dbiLinkItem
        Public Enum enumLinkType
            Finish_to_Start
            Reciprocal
            Direct
        End Enum

        Public Enum enumLinkDirection
            EndToStart
            StartToStart
            StartToEnd
            EndToEnd
        End Enum

        Public Property TimeBarFrom As dbiTimeBarItem
        Public Property TimeBarTo As dbiTimeBarItem
        Public Property Stroke As Brush

        ' Held only.
        Public Property LinkType As enumLinkType
        Public Property LinkDirection As enumLinkDirection
    End Class

    Public Class dbiHistoryItem
        Public Enum enumActionType
            CreateListItem
            DeleteListItem
            MoveListItem
            SizeTimeBar
            CreateLink
            DeleteLink
        End Enum

        Public Property Group As Integer
        Public Property ActionType As enumActionType
        Public Property ListItem As dbiListItem
        Public Property Link As dbiLinkItem

        ' What Undo and Redo need: the bar with its times and rows before and after, or, for a row
        ' moved in the list, the collection it moved in and its two positions.
        Friend TimeBar As dbiTimeBarItem
        Friend OldStart, OldEnd, NewStart, NewEnd As Date
        Friend FromItem, ToItem As dbiListItem
        Friend Rows As dbiListItemCollection
        Friend FromIndex, ToIndex As Integer
    End Class

End Namespace
