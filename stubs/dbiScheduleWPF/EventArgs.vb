' Stand-in for the third-party schedule control: the arguments of the events it raises.
Namespace Dbi.WpfControl.dbiSchedule

    Public Class FirstDrawEventArgs
        Inherits EventArgs
    End Class

    Public Class AfterTimeBarInsertedEventArgs
        Inherits EventArgs
        Public Property TimeBarItem As dbiTimeBarItem
        Public Property ListItem As dbiListItem
    End Class

    Public Class AfterTimeBarSizedEventArgs
        Inherits EventArgs
        Public Property TimeBarItem As dbiTimeBarItem
        Public Property ListItem As dbiListItem
    End Class

    Public Class AfterTimeBarRemovedEventArgs
        Inherits EventArgs
        Public Property TimeBarItem As dbiTimeBarItem
        Public Property ListItem As dbiListItem
    End Class

    Public Class AfterTimeBarMovedEventArgs
        Inherits EventArgs
        Public Property TimeBarItem As dbiTimeBarItem
        Public Property ListItemFrom As dbiListItem
        Public Property ListItemTo As dbiListItem
    End Class

    Public Class TimeBarClickEventArgs
        Inherits EventArgs
        Public Property TimeBarItem As dbiTimeBarItem
        Public Property Button As MouseButton
        Public Property MouseEvent As MouseButtonEventArgs
    End Class

    Public Class NoteClickEventArgs
        Inherits EventArgs
        Public Property ScheduleNote As dbiScheduleNote
        Public Property ListItem As dbiListItem
        Public Property Button As MouseButton
        Public Property MouseEvent As MouseButtonEventArgs
    End Class

    Public Class GuideLineClickEventArgs
        Inherits EventArgs
        Public Property GuideLine As dbiGuideLine
        Public Property NewGuideLine As Boolean
    End Class

    Public Class EditModeChangedEventArgs
        Inherits EventArgs
        Public Property EditMode As enumEditMode
    End Class

    Public Class HistoryChangeEventArgs
        Inherits EventArgs
    End Class

    Public Class ValuePointEventArgs
        Inherits EventArgs
        Public Property Value As Integer
        ''' <summary>The ruler label; a handler may rewrite it before it is drawn.</summary>
        Public Property Text As String
    End Class

    Public Class ScheduleMouseMoveEventArgs
        Inherits EventArgs
        Public Property Position As Point
    End Class

End Namespace
