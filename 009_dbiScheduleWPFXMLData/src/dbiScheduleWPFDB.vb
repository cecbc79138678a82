Namespace dbiScheduleWPFDB

    ''' <summary>
    ''' The XML database behind the Save and Load buttons: a DataSet with a table for the schedule
    ''' shown, one for the list items and one for their time bars, kept in one XML file with its
    ''' schema.
    ''' </summary>
    Public Class dbiScheduleWPFDB
        Private ReadOnly _Schedule As Dbi.WpfControl.dbiSchedule.dbiScheduleWPF
        Private ReadOnly _FileName As String
        Private ReadOnly _Data As New DataSet("dbiScheduleWPFDB")

        ''' <summary>
        ''' When True, a load or save that has finished says so in a message box.
        ''' </summary>
        Public Property LoadCompleteMessage As Boolean
        Public Property SaveCompleteMessage As Boolean

        ''' <summary>
        ''' Keeps the control and sets up the tables; "" means dbiScheduleWPFDB.xml in the user's
        ''' local application-data folder. A missing file is created, empty, with its schema.
        ''' </summary>
        Public Sub New(schedule As Dbi.WpfControl.dbiSchedule.dbiScheduleWPF, fileName As String)
            _Schedule = schedule
            If fileName = "" Then fileName = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "dbiScheduleWPFDB.xml")
            _FileName = fileName

            Dim scheduleTable As DataTable = _Data.Tables.Add("Schedule")
            scheduleTable.Columns.Add("Start", GetType(Date))
            scheduleTable.Columns.Add("End", GetType(Date))
            Dim listItemTable As DataTable = _Data.Tables.Add("ListItem")
            listItemTable.Columns.Add("ID", GetType(Integer))
            listItemTable.Columns.Add("Text", GetType(String))
            Dim timeBarTable As DataTable = _Data.Tables.Add("TimeBar")
            timeBarTable.Columns.Add("ListItemID", GetType(Integer))
            timeBarTable.Columns.Add("Start", GetType(Date))
            timeBarTable.Columns.Add("End", GetType(Date))
            timeBarTable.Columns.Add("Text", GetType(String))
            timeBarTable.Columns.Add("TextAlign", GetType(Integer))

            If Not IO.File.Exists(_FileName) Then _Data.WriteXml(_FileName, XmlWriteMode.WriteSchema)
        End Sub

        ''' <summary>
        ''' Stores the first schedule's Start and End, each list item's first cell and its bars, and
        ''' writes the file. Returns Nothing, or the exception that stopped it.
        ''' </summary>
        Public Function SaveAll2XMLDB() As Exception
            Try
                _Data.Clear()
                _Data.Tables("Schedule").Rows.Add(_Schedule.Schedules(0).Start, _Schedule.Schedules(0).End)
                For id As Integer = 0 To _Schedule.Items.Count - 1
                    Dim item As Dbi.WpfControl.dbiSchedule.dbiListItem = _Schedule.Items(id)
                    _Data.Tables("ListItem").Rows.Add(id, item.Cells(0).Text)
                    For Each bar As Dbi.WpfControl.dbiSchedule.dbiTimeBarItem In item.TimeBars
                        _Data.Tables("TimeBar").Rows.Add(id, bar.Start, bar.End, bar.Text, CInt(bar.TextAlign))
                    Next
                Next
                _Data.WriteXml(_FileName, XmlWriteMode.WriteSchema)
                If SaveCompleteMessage Then MessageBox.Show("The schedule has been saved to " & _FileName & ".")
                Return Nothing
            Catch ex As Exception
                Return ex
            End Try
        End Function

        ''' <summary>
        ''' Reads the file, rebuilds the list items and their bars, sets the first schedule's Start
        ''' and End and redraws. Returns Nothing, or the exception that stopped it.
        ''' </summary>
        Public Function LoadAllFromXMLDB() As Exception
            Try
                _Data.Clear()
                _Data.ReadXml(_FileName, XmlReadMode.IgnoreSchema)
                Dim scheduleRow As DataRow = _Data.Tables("Schedule").Rows(0)
                Dim items As New Dictionary(Of Integer, Dbi.WpfControl.dbiSchedule.dbiListItem)
                _Schedule.Items.Clear()
                For Each row As DataRow In _Data.Tables("ListItem").Rows
                    Dim item As New Dbi.WpfControl.dbiSchedule.dbiListItem(row("Text").ToString())
                    items(CInt(row("ID"))) = item
                    _Schedule.Items.Add(item)
                Next
                For Each row As DataRow In _Data.Tables("TimeBar").Rows
                    Dim bar As New Dbi.WpfControl.dbiSchedule.dbiTimeBarItem(CDate(row("Start")), CDate(row("End")), row("Text").ToString())
                    bar.TextAlign = CType(row("TextAlign"), Dbi.WpfControl.dbiSchedule.enumBarTextAlign)
                    items(CInt(row("ListItemID"))).TimeBars.Add(bar)
                Next
                _Schedule.Schedules(0).Start = CDate(scheduleRow("Start"))
                _Schedule.Schedules(0).End = CDate(scheduleRow("End"))
                _Schedule.Invalidate()
                If LoadCompleteMessage Then MessageBox.Show("The schedule has been loaded from " & _FileName & ".")
                Return Nothing
            Catch ex As Exception
                Return ex
            End Try
        End Function
    End Class

End Namespace
