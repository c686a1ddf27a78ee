Imports Microsoft.Win32
Imports EvtaRioServerAdmin

''' <summary>The admin program and its forms, with the settings in the test run's registry folder and the test database.</summary>
Public Class AdminTests
    Private Const ServiceName As String = "EvtaRio Server Service"
    Private Const Root As String = "HKEY_LOCAL_MACHINE\Software\Sytaria\EvtaRioServer\" & ServiceName

    Public Sub New()
        DALogReport.FileName = IO.Path.Combine(IO.Path.GetTempPath(), "ServerAdminTestsSession.log")
        Registry.SetValue(Root, "LogScheduleEnabled", 1, RegistryValueKind.DWord)
        Registry.SetValue(Root, "ChatTCPPort", 6123, RegistryValueKind.DWord)
        DACommonSettings.ClearCache()
        CommonData.CustomActions = New EvtaRioCustomActions()
        Dim settings As DACommonSettings = CommonData.CustomActions.GetSettingsObject(ServiceName)
        DACommon.DataAccess.ConnectionString = settings.GetConnectionString()
        CommonData.DataAccess = CommonData.CustomActions.GetDataAcessObject(settings)
    End Sub

    Private Shared Function Find(Of T As Control)(ByVal parent As Control, Optional ByVal name As String = Nothing) As T
        For Each child As Control In parent.Controls
            If TypeOf child Is T AndAlso (name Is Nothing OrElse child.Name = name) Then Return DirectCast(child, T)
            Dim inner As T = Find(Of T)(child, name)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    Private Shared Function Until(ByVal condition As Func(Of Boolean)) As Boolean
        Dim giveUp As Date = Date.Now.AddSeconds(20)
        While Not condition() AndAlso Date.Now < giveUp
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        End While
        Return condition()
    End Function

    <Fact>
    Public Sub TheTraysCommandLineReachesTheAdminStartFlags()
        ApplicationStarter.ParseCommandLine({"/opt/PriroVel.exe", "-tevtario", "-openmain", "-dblog", "-opensettings", "-openservicecp", """-wsEvtaRio Server Service-Two"""})

        Assert.True(ApplicationStarter.OpenMain)
        Assert.True(ApplicationStarter.OpenDBLog)
        Assert.True(ApplicationStarter.OpenSettingsForm)
        Assert.True(ApplicationStarter.OpenServiceCP)
        Assert.Equal("EvtaRio Server Service-Two", ApplicationStarter.ServiceDisplayName)
        ApplicationStarter.ParseCommandLine({"-xEvtaRio|Server|Service", "-restart"})
        Assert.Equal("EvtaRio Server Service", ApplicationStarter.ServiceDisplayName)
        Assert.Equal("restart", ApplicationStarter.ServiceAction)
    End Sub

    <Fact>
    Public Sub TheTraysSwitchesReachItsStarter()
        Dim parse As Reflection.MethodInfo = GetType(PriroVel.TrayApplicationStarter).GetMethod("ParseParameters", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        parse.Invoke(Nothing, New Object() {New String() {"-tevtario", "-sEvtaRio Server Service-Two", "-dblogt"}})

        Assert.Equal(PriroVel.ApplicationType.EvtaRioServer, PriroVel.TrayApplicationStarter.ApplicationType)
        Assert.True(PriroVel.TrayApplicationStarter.OpenDBLog)
        Assert.Equal("evtario server service-two", PriroVel.TrayApplicationStarter.LastConnectedService)
    End Sub

    <Fact>
    Public Sub TheEvtaRioActionsHandOutTheServicesSettingsAndDataAccess()
        Dim settings As RenriVio.JalvoBexSettings = Assert.IsType(Of RenriVio.JalvoBexSettings)(CommonData.CustomActions.GetSettingsObject(ServiceName))
        Assert.Equal(6123, settings.ChatTCPPort)
        Assert.IsType(Of RenriVio.EvtaRioServerDataAccess)(CommonData.CustomActions.GetDataAcessObject(settings))
        Assert.Equal("EvtaRio Server -Two", CommonData.CustomActions.GetServiceName("EvtaRio Server Service-Two"))
    End Sub

    <Fact>
    Public Sub WindowTitlesNameTheServiceAsTheTrayDoes()
        Assert.Equal("About EvtaRio Admin", CommonData.GenerateWindowTitle(ServerForm.About, "EvtaRio Admin"))
        Assert.Equal("Select Service", CommonData.GenerateWindowTitle(ServerForm.SelectService, "EvtaRio Admin"))
        Assert.Equal("Service Control Panel", CommonData.GenerateWindowTitle(ServerForm.ServiceControlPanel, "EvtaRio Admin"))
        Assert.Equal("EvtaRio Admin", CommonData.GenerateWindowTitle(ServerForm.Main, "EvtaRio Admin"))
        Assert.Equal("EvtaRio Admin Active Log", CommonData.GenerateWindowTitle(ServerForm.ActiveLog, "EvtaRio Admin"))
        Assert.Equal("EvtaRio Admin Settings", CommonData.GenerateWindowTitle(ServerForm.Settings, "EvtaRio Admin"))
        Assert.Equal("EvtaRio Server -Two", CommonData.GenerateWindowTitle(ServerForm.Main, "EvtaRio Admin", "EvtaRio Server Service-Two"))
        Assert.Equal("EvtaRio Server Active Log", CommonData.GenerateWindowTitle(ServerForm.ActiveLog, "EvtaRio Admin", ServiceName))
        Assert.Equal("EvtaRio Server Settings", CommonData.GenerateWindowTitle(ServerForm.Settings, "EvtaRio Admin", ServiceName))
    End Sub

    <Fact>
    Public Sub SummariesDescribeOneTimeWeeklyAndMonthlySchedules()
        Dim once As String = ScheduleBase.GenerateSummary(ScheduleType.OneTime, New Date(2026, 5, 1, 14, 30, 0))
        Dim weekly As String = ScheduleBase.GenerateSummary(ScheduleType.Recurring, ScheduleRecurrentType.Weekly, New Date(2026, 1, 1), Nothing, Nothing,
                                                            ScheduleDailyFrequencyType.Once, New TimeSpan(6, 30, 0), Nothing, Nothing, 2, ScheduleDayOfWeek.Monday Or ScheduleDayOfWeek.Friday)
        Dim monthly As String = ScheduleBase.GenerateSummary(ScheduleType.Recurring, ScheduleRecurrentType.Monthly, New Date(2026, 1, 1), New Date(2026, 12, 31), 30,
                                                             ScheduleDailyFrequencyType.ScheduleDailyFrequencyType_Repeated, Nothing, New TimeSpan(8, 0, 0), New TimeSpan(10, 0, 0),
                                                             1, ScheduleDayOfWeekEx.Tuesday, ScheduleMonthlyFrequencyType.WeekDay, ScheduleWeekOrder.Second, 0)

        Assert.Equal(String.Format("Occurs on {0:d} at {0:T}.", New Date(2026, 5, 1, 14, 30, 0)), once)
        Assert.Equal(String.Format("Occurs every 2 week(s) on Monday, Friday at 06:30:00. Schedule will be used starting on {0:d}.", New Date(2026, 1, 1)), weekly)
        Assert.Equal(String.Format("Occurs every 1 month(s) on the second Tuesday every 30 minute(s) between 08:00:00 and 10:00:00. Schedule will be used between {0:d} and {1:d}.",
                                   New Date(2026, 1, 1), New Date(2026, 12, 31)), monthly)
    End Sub

    <Fact>
    Public Sub TheActiveLogShowsHeadersAndTheirLinesFromTheDatabase()
        Dim headerSys As Integer = -1
        CommonData.DataAccess.InsertLogLine(headerSys, "first step", LogLineType.Report, LogStatusType.OK, "went fine", Nothing, 0, "Log window test", LogHeaderType.Schedule, LogStatusType.OK, "header")
        CommonData.DataAccess.InsertLogLine(headerSys, "second step", LogLineType.Warning, LogStatusType.Failure, "went wrong", Nothing, 0, "Log window test", LogHeaderType.Schedule, LogStatusType.Failure, "header")
        Using log As New LogForm()
            log.Show()
            log.OnLoadForm()
            Dim types As AdvComboBox = Find(Of AdvComboBox)(log)
            types.SelectedItemTag = CInt(LogHeaderType.Schedule)
            Dim tree As TreeListView = Find(Of TreeListView)(log)
            Dim header As TreeListViewItem = Nothing
            Assert.True(Until(Function()
                                  header = tree.Items.FirstOrDefault(Function(i) Convert.ToInt32(i.Tag) = headerSys)
                                  Return header IsNot Nothing
                              End Function))

            Assert.Equal("Log window test", header.SubItems(1).Text)
            tree.Toggle(header)
            Assert.Equal({"first step", "second step"}, header.Items.Select(Function(i) i.SubItems(1).Text).ToArray())
            Assert.Equal(GlobalLibrary.Global.LogLineErrorColor, header.Items(1).SubItems(0).BackColor)
        End Using
    End Sub

    <Fact>
    Public Sub AWeeklyScheduleIsSavedAndReadBackByTheScheduleForm()
        Dim parameters As New ArrayList(Of Item)
        For Each pair As Object() In {New Object() {"ScheduleName", "weekly before"}, New Object() {"ScheduleTypeSys", 3}, New Object() {"IsBuiltIn", False},
                                     New Object() {"RecurringTypeSys", 2}, New Object() {"RecursEveryPeriod", 1}, New Object() {"SelectedDayCode", CInt(ScheduleDayOfWeek.Tuesday Or ScheduleDayOfWeek.Thursday)},
                                     New Object() {"DailyFrequencyTypeSys", 1}, New Object() {"DailyOccursOnceTime", Date.Today.AddHours(7)}, New Object() {"DurationStartDate", Date.Today}}
            parameters.Add(New Item(pair(0), pair(1)))
        Next
        Dim scheduleSys As Integer = CommonData.DataAccess.InsertUpdateSchedule(parameters).Tables(0).Rows(0).Field(Of Integer)(0)

        Using form As New DefineScheduleForm With {.scheduleSys = scheduleSys}
            form.Show()
            Application.DoEvents()
            Find(Of TextBox)(form, "txtScheduleName").Text = "weekly after"
            Find(Of Button)(form, "btnOk").PerformClick()
            Assert.Equal(DialogResult.OK, form.DialogResult)
        End Using

        Dim saved As ScheduleRecurrentWeekly = Assert.IsType(Of ScheduleRecurrentWeekly)(CommonData.DataAccess.GetScheduleEx(Nothing).ToArray().Single(Function(s) s.ScheduleID = scheduleSys))
        Assert.Equal("weekly after", saved.ScheduleName)
        Assert.Equal(ScheduleDayOfWeek.Tuesday Or ScheduleDayOfWeek.Thursday, saved.SelectedDay)
        Assert.Equal(New TimeSpan(7, 0, 0), saved.DailyOccursOnceTime.Value)
        Assert.Contains("on Tuesday, Thursday at 07:00:00", saved.Description)
    End Sub
End Class
