Public Class ScheduleEngineTests

    <Fact>
    Public Sub DailySchedulesRunEveryHalfHourBetweenTheirTimesOnTheirDays()
        Dim schedule As New ScheduleRecurrentDaily(New Date(2026, 1, 1), Nothing, Nothing, New TimeSpan(8, 0, 0), New TimeSpan(10, 0, 0), 30, 2,
                                                   ScheduleDailyFrequencyType.ScheduleDailyFrequencyType_Repeated)

        Assert.Equal(New Date(2026, 1, 1, 8, 0, 0), schedule.GetNextRuntime(New Date(2025, 12, 30)).Value)
        Assert.Equal(New Date(2026, 1, 3, 9, 30, 0), schedule.GetNextRuntime(New Date(2026, 1, 3, 9, 10, 0)).Value)
        Assert.Equal(New Date(2026, 1, 5, 8, 0, 0), schedule.GetNextRuntime(New Date(2026, 1, 3, 10, 0, 0)).Value)
    End Sub

    <Fact>
    Public Sub WeeklySchedulesRunOnTheirSelectedDaysOnly()
        Dim schedule As New ScheduleRecurrentWeekly(New Date(2026, 3, 1), Nothing, New TimeSpan(6, 30, 0), Nothing, Nothing, Nothing, 1,
                                                    ScheduleDayOfWeek.Monday Or ScheduleDayOfWeek.Friday, ScheduleDailyFrequencyType.Once)

        Assert.Equal(New Date(2026, 3, 6, 6, 30, 0), schedule.GetNextRuntime(New Date(2026, 3, 4, 7, 0, 0)).Value)
        Assert.Equal(New Date(2026, 3, 9, 6, 30, 0), schedule.GetNextRuntime(New Date(2026, 3, 6, 6, 30, 0)).Value)
    End Sub

    <Fact>
    Public Sub MonthlySchedulesFindTheNamedWeekdayOrDayOfTheMonth()
        Dim secondTuesday As New ScheduleRecurrentMonthly(New Date(2026, 1, 1), Nothing, New TimeSpan(23, 0, 0), Nothing, Nothing, Nothing, 1,
                                                          ScheduleDayOfWeekEx.Tuesday, Nothing, ScheduleMonthlyFrequencyType.WeekDay,
                                                          ScheduleWeekOrder.Second, ScheduleDailyFrequencyType.Once)
        Dim lastWeekday As New ScheduleRecurrentMonthly(New Date(2026, 1, 1), Nothing, New TimeSpan(18, 0, 0), Nothing, Nothing, Nothing, 1,
                                                        ScheduleDayOfWeekEx.WeekDay, Nothing, ScheduleMonthlyFrequencyType.WeekDay,
                                                        ScheduleWeekOrder.Last, ScheduleDailyFrequencyType.Once)
        Dim fifteenthEveryThirdMonth As New ScheduleRecurrentMonthly(New Date(2026, 1, 1), New Date(2026, 12, 31), New TimeSpan(1, 0, 0), Nothing, Nothing, Nothing, 3,
                                                                     ScheduleDayOfWeekEx.Day, 15, ScheduleMonthlyFrequencyType.Day,
                                                                     ScheduleWeekOrder.First, ScheduleDailyFrequencyType.Once)

        Assert.Equal(New Date(2026, 3, 10, 23, 0, 0), secondTuesday.GetNextRuntime(New Date(2026, 3, 1)).Value)
        Assert.Equal(New Date(2026, 1, 30, 18, 0, 0), lastWeekday.GetNextRuntime(New Date(2026, 1, 20)).Value)
        Assert.Equal(New Date(2026, 4, 15, 1, 0, 0), fifteenthEveryThirdMonth.GetNextRuntime(New Date(2026, 1, 16)).Value)
        Assert.Null(fifteenthEveryThirdMonth.GetNextRuntime(New Date(2026, 10, 16)))
    End Sub

    <Fact>
    Public Sub OneTimeSchedulesRunOnceAndStartupSchedulesAtNoSetTime()
        Dim once As New ScheduleRunOnce(New Date(2026, 5, 1, 12, 0, 0))

        Assert.Equal(New Date(2026, 5, 1, 12, 0, 0), once.GetNextRuntime(New Date(2026, 4, 1)).Value)
        Assert.Null(once.GetNextRuntime(New Date(2026, 5, 1, 12, 0, 0)))
        Assert.Null(New ScheduleOnStartup().GetNextRuntime(Date.Now))
    End Sub

    <Fact>
    Public Sub TheEngineRunsASqlTaskWhenItsScheduleFallsDue()
        DataAccess.ConnectionString = DataAccess.FormatConnectionString("127.0.0.1", "BrideRel", "admin", "")
        DataAccess.ExecuteCommand("UPDATE Sites SET SiteName = NULL WHERE SiteSys = 100000")
        Dim schedule As New ScheduleRunOnce(Date.Now.AddSeconds(1.5)) With {.ScheduleID = 900}
        Dim task As New SQLScheduleAction("UPDATE Sites SET SiteName = 'run by the engine' WHERE SiteSys = 100000") With {.ActionID = 901, .ScheduleID = 900, .Enabled = True}
        Dim tasks As New ArrayListSlim(Of IScheduleAction)
        tasks.Add(task)
        Dim engine As New Engine
        Dim ran As New Threading.ManualResetEventSlim
        AddHandler engine.ActionInvoked, Sub(sender, e) ran.Set()
        engine.UpdateSchedules({schedule})
        engine.UpdateActions(Of SQLScheduleAction)(tasks)

        Assert.Equal(schedule.LaunchDate, engine.GetNextRuntime(task).Value)
        engine.Start()
        Try
            Assert.True(ran.Wait(TimeSpan.FromSeconds(15)))
        Finally
            engine.Stop()
        End Try

        Assert.Null(task.Error)
        Assert.Equal("run by the engine", New CommonDataAccess(New DACommonSettings("HKEY_LOCAL_MACHINE\Software\Sytaria\Test")).GetDefaultSiteName())
        Assert.Null(engine.GetNextRuntime(task))
    End Sub
End Class
