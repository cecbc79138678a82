' Stand-in for the third-party schedule control: the enumerations its callers use.
Namespace Dbi.WpfControl.dbiSchedule

    Public Enum enumTimeType
        Hours
        Days
        Weeks
        Months
        Years
        Hour = Hours
    End Enum

    Public Enum enumRulerAlign
        Top
        Middle
        Left
        Right
        Centre
        Overlay
    End Enum

    Public Enum enumMonthFormat
        Weeks
        Dates
    End Enum

    Public Enum enumYearFormat
        Weeks
        Months
        Quarters
    End Enum

    Public Enum enumSnapToDivisions
        YesOnEndChange
        NoChangeAllowed
    End Enum

    Public Enum enumGuideLinePosition
        Behind
        Over
    End Enum

    Public Enum enumImageAlignment
        Left
        Right
    End Enum

    Public Enum enumAlignment
        Left
        Center
        Right
    End Enum

    Public Enum enumEditMode
        Normal
        [Select]
        GuideLine
        None
        EditLinkActive
        EditLinkDeActive
        MoveListItems
        EditTimebarSize
        MoveTimebars
    End Enum

    Public Enum enumBarTextAlign
        LeftInBar
        CenterInBar
        RightInBar
        LeftOutBar
        RightOutBar
        MiddleCenter
    End Enum

    <Flags>
    Public Enum enumImageIntoView
        None = 0
        ZeroX = 1
        MaxX = 2
    End Enum

    Public Enum enumScheduleArea
        None
        Ruler
        List
        ScheduleGrid
    End Enum

End Namespace
