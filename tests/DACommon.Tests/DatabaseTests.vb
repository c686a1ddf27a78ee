Imports HelperLibrary.ScheduleEngine

''' <summary>
''' DACommon against the test database, reached through the SQL Server stand-in on 127.0.0.1.
''' </summary>
Public Class DatabaseTests
    Private Const Root As String = "HKEY_LOCAL_MACHINE\Software\Sytaria\EvtaRioServer\Database Test"
    Private ReadOnly data As CommonDataAccess

    Private Class EvtaRioDataAccess
        Inherits CommonDataAccess

        Public Sub New(ByVal settings As DACommonSettings)
            MyBase.New(settings)
        End Sub

        Protected Overrides Function GetAnomalyProcedureName() As String
            Return "Exec LogAnomaly "
        End Function
    End Class

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this runs before every test. The connection
    ''' string is static on DataAccess and shared by all of them. Schedule logging is switched on
    ''' because the log tests below write Schedule headers and lines.
    ''' </summary>
    Public Sub New()
        DALogReport.FileName = IO.Path.Combine(IO.Path.GetTempPath(), "DACommonTestsSession.log")
        DataAccess.ConnectionString = DataAccess.FormatConnectionString("127.0.0.1", "BrideRel", "admin", "")
        data = New EvtaRioDataAccess(New DACommonSettings(Root))
        data.Settings.LogScheduleEnabled = True
    End Sub

    ''' <summary>
    ''' Arguments must come in name, value pairs: Params("LogHeaderSys", 5) gives one Item. An odd
    ''' count makes pairs(i + 1) run past the end.
    ''' </summary>
    Private Shared Function Params(ByVal ParamArray pairs() As Object) As ArrayList(Of Item)
        Dim list As New ArrayList(Of Item)
        For i As Integer = 0 To pairs.Length - 1 Step 2
            list.Add(New Item(pairs(i), pairs(i + 1)))
        Next
        Return list
    End Function

    ''' <summary>
    ''' Fixture.Scalar changes the row outside DataAccess's cache. The (False, False) calls keep
    ''' returning the cached "before", even after the plain call has read "after". Only the (False,
    ''' True) call replaces the cached entry, after which (False, False) returns "after".
    ''' </summary>
    <Fact>
    Public Sub CachedResultsComeBackUntilARefreshIsAsked()
        Dim header As Integer = data.InsertLogHeader("cache probe", LogHeaderType.Schedule, LogStatusType.OK, "before")
        Const query As String = "SELECT Message FROM LogHeaders WHERE LogHeaderName = 'cache probe'"
        Assert.Equal("before", DataAccess.ExecuteCommand(query, False, False).Tables(0).Rows(0)(0))

        Fixture.Scalar("UPDATE LogHeaders SET Message = @p0 WHERE LogHeaderSys = @p1", "after", header)
        Assert.Equal("before", DataAccess.ExecuteCommand(query, False, False).Tables(0).Rows(0)(0))
        Assert.Equal("after", DataAccess.ExecuteCommand(query).Tables(0).Rows(0)(0))
        Assert.Equal("before", DataAccess.ExecuteCommand(query, False, False).Tables(0).Rows(0)(0))
        Assert.Equal("after", DataAccess.ExecuteCommand(query, False, True).Tables(0).Rows(0)(0))
        Assert.Equal("after", DataAccess.ExecuteCommand(query, False, False).Tables(0).Rows(0)(0))
        ' A query with no rows gives Nothing, not an empty DataSet.
        Assert.Null(DataAccess.ExecuteCommand("SELECT Message FROM LogHeaders WHERE LogHeaderSys = -5"))
    End Sub

    <Fact>
    Public Sub LogHeadersAndLinesAreWrittenReadAndDeleted()
        ' -1 asks InsertLogLine for a new header. The test expects the new header's id written
        ' back into headerSys and reused by the second call, which leaves it unchanged.
        Dim headerSys As Integer = -1
        Dim firstLine As Integer = data.InsertLogLine(headerSys, "step one", LogLineType.Report, LogStatusType.OK, "first", Nothing, 0,
                                                      "Nightly", LogHeaderType.Schedule, LogStatusType.Warning, "header text")
        Dim firstHeader As Integer = headerSys
        data.InsertLogLine(headerSys, "step two", LogLineType.Warning, LogStatusType.Warning, New ApplicationException("went wrong"), "details", 0,
                           "Nightly", LogHeaderType.Schedule, LogStatusType.Failure, "header text")

        Assert.True(firstLine > 0)
        Assert.Equal(firstHeader, headerSys)
        Dim header As DataRow = data.GetLogHeader(Params("LogHeaderTypeSys", CInt(LogHeaderType.Schedule))).Tables(0).AsEnumerable().Single(Function(r) r.Field(Of Integer)("LogHeaderSys") = headerSys)
        Assert.Equal("Nightly", header("LogHeaderName"))
        Assert.Equal("header text", header("Message"))
        ' The header ends with the status passed with the later line, Failure, not the Warning
        ' given when it was created.
        Assert.Equal(CInt(LogStatusType.Failure), header("LogStatusTypeSys"))
        Dim lines As DataTable = data.GetLogLine(Params("LogHeaderSys", headerSys)).Tables(0)
        Assert.Equal(2, lines.Rows.Count)
        Assert.Equal("step one", lines.Rows(0)("LogLineName"))
        ' The exception passed as the message is stored as text that contains its message.
        Assert.Contains("went wrong", CStr(lines.Rows(1)("Message")))

        data.DeleteLog(Params("LogHeaderTypeSys", CInt(LogHeaderType.Schedule)))
        ' After DeleteLog for Schedule headers, no lines of this header are left, and GetLogLine
        ' gives Nothing for the empty result.
        Assert.Null(data.GetLogLine(Params("LogHeaderSys", headerSys)))
    End Sub

    <Fact>
    Public Sub LogWritesAreSkippedWhileTheirCategoryIsOff()
        data.Settings.LogChatEnabled = False
        ' With LogChatEnabled off, the insert is skipped and -1 comes back in place of a header
        ' id.
        Assert.Equal(-1, data.InsertLogHeader("chat", LogHeaderType.Chat, LogStatusType.OK, "not written"))
    End Sub

    <Fact>
    Public Sub SavedDailyAndMonthlySchedulesAreBuiltAsScheduleObjects()
        Dim today As Date = Date.Today
        ' Each call returns the new schedule's id in the first column of its first row. Times are
        ' passed as today plus hours, and the built schedule keeps only the time of day:
        ' today.AddHours(8) comes back as 8 hours. The asserts expect RecurringTypeSys 1 to build
        ' a daily schedule, 3 a monthly one, DailyFrequencyTypeSys 2 a repeated frequency and
        ' MonthlyFrequencyTypeSys 2 a week-day rule.
        Dim daily As Integer = data.InsertUpdateSchedule(Params("ScheduleName", "daily test", "ScheduleTypeSys", 3, "IsBuiltIn", False,
            "RecurringTypeSys", 1, "RecursEveryPeriod", 2, "DailyFrequencyTypeSys", 2, "DailyStartTime", today.AddHours(8),
            "DailyEndTime", today.AddHours(10), "DailyOccursEvery", 30, "DurationStartDate", today, "Description", "d")).Tables(0).Rows(0).Field(Of Integer)(0)
        Dim monthly As Integer = data.InsertUpdateSchedule(Params("ScheduleName", "monthly test", "ScheduleTypeSys", 3, "IsBuiltIn", False,
            "RecurringTypeSys", 3, "RecursEveryPeriod", 1, "MonthlyFrequencyTypeSys", 2, "SelectedDayCode", CInt(ScheduleDayOfWeekEx.Tuesday),
            "MonthlyWeekOrderSys", CInt(ScheduleWeekOrder.Second), "DailyFrequencyTypeSys", 1, "DailyOccursOnceTime", today.AddHours(23),
            "DurationStartDate", today, "DurationEndDate", today.AddYears(1), "Description", "m")).Tables(0).Rows(0).Field(Of Integer)(0)

        ' The schedules made here are picked out by the ids returned above.
        Dim schedules As ScheduleBase() = data.GetScheduleEx(Nothing).ToArray()

        Dim d As ScheduleRecurrentDaily = Assert.IsType(Of ScheduleRecurrentDaily)(schedules.Single(Function(s) s.ScheduleID = daily))
        Assert.Equal(TimeSpan.FromHours(8), d.DailyStartTime.Value)
        Assert.Equal(TimeSpan.FromHours(10), d.DailyEndTime.Value)
        Assert.Equal(30, d.DailyOccursEvery.Value)
        Assert.Equal(2, d.RecursEveryPeriod)
        Assert.Equal(ScheduleDailyFrequencyType.ScheduleDailyFrequencyType_Repeated, d.DailyFrequencyType)
        Dim m As ScheduleRecurrentMonthly = Assert.IsType(Of ScheduleRecurrentMonthly)(schedules.Single(Function(s) s.ScheduleID = monthly))
        Assert.Equal(ScheduleMonthlyFrequencyType.WeekDay, m.MonthlyFrequencyType)
        Assert.Equal(ScheduleDayOfWeekEx.Tuesday, m.SelectedDay)
        Assert.Equal(ScheduleWeekOrder.Second, m.Week)
        Assert.Equal(today.AddYears(1), m.DurationEndDate.Value)
    End Sub

    <Fact>
    Public Sub SqlTasksAreBuiltFromTheirActionRows()
        data.InsertUpdateScheduleAction(Params("ScheduleActionSys", Nothing, "ScheduleActionName", "Purge", "Command", "DELETE FROM Anomalies",
                                               "Enabled", True, "ScheduleSys", 1, "ScheduleActionTypeSys", 3, "IsBuiltIn", False, "DefaultTimeout", 45))

        Dim tasks As SQLScheduleAction() = data.GetSQLScheduleActions().Cast(Of SQLScheduleAction)().ToArray()

        Dim purge As SQLScheduleAction = tasks.Single(Function(t) t.ActionName = "Purge")
        Assert.Equal("DELETE FROM Anomalies", purge.Command)
        Assert.Equal(45, purge.DefaultTimeout.Value)
        Assert.Equal(1, purge.ScheduleID.Value)
        Assert.True(purge.Enabled)
        ' Besides the inserted task, the database is expected to hold a built-in "Backup Database"
        ' task that is disabled.
        Assert.Contains(tasks, Function(t) t.ActionName = "Backup Database" AndAlso t.IsBuiltIn AndAlso Not t.Enabled)
    End Sub

    <Fact>
    Public Sub ConnectionTestsPassForTheServerAndFailForAClosedPort()
        Assert.True(data.TestConnection())
        Assert.True(CommonDataAccess.TestConnection("127.0.0.1", "BrideRel", "admin", ""))
        Assert.ThrowsAny(Of Exception)(Function() CommonDataAccess.TestConnection("127.0.0.1,1", "BrideRel", "admin", ""))
    End Sub

    <Fact>
    Public Sub TheSameAnomalyIsStoredOnceADay()
        ' The Guid makes the message unique, so the count below sees only this test's anomaly.
        Dim marker As String = Guid.NewGuid().ToString()
        Dim anomaly As New InvalidOperationException(marker)

        ' The first report is stored and returns True. The same exception again is refused with
        ' False, and only one row remains.
        Assert.True(data.ReportAnomaly(anomaly, 7))
        Assert.False(data.ReportAnomaly(anomaly, 7))

        Assert.Equal(1L, Convert.ToInt64(Fixture.Scalar("SELECT count(*) FROM Anomalies WHERE ErrorMessage LIKE @p0", "%" & marker & "%")))
    End Sub

    ''' <summary>Validation as the SQL task editor does it: PARSEONLY on, the task's text, PARSEONLY off, on one connection.</summary>
    <Fact>
    Public Sub ValidatingATaskChecksItWithoutRunningItAndRefusesABadOne()
        ' current starts as Nothing; ExecuteCommandEx opens a connection, hands it back through
        ' current, and the later calls reuse it. This matters because SET PARSEONLY affects only
        ' its own connection. Between ON and OFF, statements are parsed but not run, so the good
        ' UPDATE does nothing and the bad one fails at parse.
        Dim current As SqlClient.SqlConnection = Nothing
        DataAccess.ExecuteCommandEx(current, " SET PARSEONLY ON ", True, True, 60)
        DataAccess.ExecuteCommandEx(current, "UPDATE Sites SET SiteName = 'validated' WHERE SiteSys = 100000", True, True, 30)
        Assert.ThrowsAny(Of Exception)(Function() DataAccess.ExecuteCommandEx(current, "UPDATE Sites SETT SiteName = 'validated'", True, True, 30))
        DataAccess.ExecuteCommandEx(current, " SET PARSEONLY OFF ", True, True, 60)

        ' With PARSEONLY off, the SELECT really runs on the same connection, which the test closes
        ' itself.
        Assert.NotNull(DataAccess.ExecuteCommandEx(current, "SELECT SiteSys FROM Sites", True, True, 30))
        current.Close()
        ' No row was renamed, so the UPDATE sent while PARSEONLY was on never ran.
        Assert.Equal(0, CInt(Fixture.Scalar("SELECT count(*) FROM Sites WHERE SiteName = 'validated'")))
    End Sub

    ''' <summary>The SQL task editor's results preview: the task between BEGIN and ROLLBACK TRANSACTION.</summary>
    <Fact>
    Public Sub APreviewShowsATasksRowsAndUndoesItsChanges()
        ' All in one batch: the SELECT inside the transaction sees the uncommitted update, and
        ' ROLLBACK undoes it before the call returns. The preview shows "previewed" while no row
        ' keeps it.
        Dim ds As DataSet = DataAccess.ExecuteCommand(" BEGIN TRANSACTION UPDATE Sites SET SiteShortName = 'previewed' WHERE SiteSys = 100000; SELECT SiteShortName FROM Sites WHERE SiteSys = 100000 ROLLBACK TRANSACTION ", True, True, 30)

        Assert.Equal("previewed", ds.Tables(0).Rows(0)(0))
        Assert.Equal(0, CInt(Fixture.Scalar("SELECT count(*) FROM Sites WHERE SiteShortName = 'previewed'")))
    End Sub
End Class
