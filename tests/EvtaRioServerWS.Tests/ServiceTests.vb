Imports System.IO
Imports System.Net.Sockets
Imports Microsoft.Win32
Imports RenriVio

''' <summary>
''' The service against the test database, with its settings in the test run's Mono registry folder.
''' </summary>
Public Class ServiceTests
    Private Const Root As String = "HKEY_LOCAL_MACHINE\Software\Sytaria\EvtaRioServer\EvtaRio Server Service"
    Private ReadOnly calendars As String = Path.Combine(Path.GetTempPath(), "calendars-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly chatPort As Integer = New Random().Next(40000, 50000)

    Public Sub New()
        DALogReport.FileName = Path.Combine(Path.GetTempPath(), "EvtaRioServerWSTestsSession.log")
        Directory.CreateDirectory(calendars)
        For Each pair As String() In {({"FirstRun", "0"}), ({"ChatTCPPort", CStr(chatPort)}), ({"EXEnabled", "1"}), ({"ADEnabled", "1"}),
                                      ({"LogScheduleEnabled", "1"}), ({"LogChatEnabled", "1"}), ({"LogEXSynchronizationEnabled", "1"}),
                                      ({"LogADSynchronizationEnabled", "1"})}
            Registry.SetValue(Root, pair(0), CInt(pair(1)), RegistryValueKind.DWord)
        Next
        Registry.SetValue(Root, "EXServer", New Uri(calendars).AbsoluteUri)
        Registry.LocalMachine.OpenSubKey(Root.Substring(Root.IndexOf("\"c) + 1)).Flush()
        DACommonSettings.ClearCache()
        DataAccess.ConnectionString = DataAccess.FormatConnectionString("127.0.0.1", "BrideRel", "admin", "")
    End Sub

    Private Shared Function Scalar(ByVal sql As String) As Object
        Dim ds As DataSet = DataAccess.ExecuteCommand(sql)
        Return If(ds Is Nothing, Nothing, ds.Tables(0).Rows(0)(0))
    End Function

    Private Shared Function NewOrganization(ByVal name As String) As Integer
        Return CInt(Scalar(String.Format("INSERT INTO Organizations (OrganizationName, OrganizationKey) VALUES ('{0}', 'key') RETURNING OrganizationSys", name)))
    End Function

    Private Shared Function Until(ByVal condition As Func(Of Boolean), ByVal seconds As Integer) As Boolean
        Dim giveUp As Date = Date.Now.AddSeconds(seconds)
        While Date.Now < giveUp
            If condition() Then Return True
            Threading.Thread.Sleep(250)
        End While
        Return condition()
    End Function

    Private Function ChatAnswers() As Boolean
        Try
            Using client As New TcpClient("127.0.0.1", chatPort)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function

    <Fact>
    Public Sub TheServiceStartsLogsListensRunsItsSqlTasksAndStops()
        Dim before As Object = Scalar("SELECT coalesce(max(LogLineSys), 0) FROM LogLines")
        Dim schedule As Object = Scalar(String.Format("INSERT INTO Schedules (ScheduleName, ScheduleTypeSys, RunOnceLaunchDateTime) VALUES ('soon', 2, '{0:yyyy-MM-dd HH:mm:ss}') RETURNING ScheduleSys", Date.Now.AddSeconds(12)))
        Dim task As Object = Scalar(String.Format("INSERT INTO ScheduleActions (ScheduleActionName, ScheduleActionTypeSys, Command, ScheduleSys) VALUES ('mark', 3, 'UPDATE Sites SET SiteShortName = ''marked'' WHERE SiteSys = 100000', {0}) RETURNING ScheduleActionSys", schedule))
        Dim bin As String = Path.GetDirectoryName(GetType(EvtaRioServerService).Assembly.Location)
        bin = Path.GetFullPath(Path.Combine(bin, "..", "..", "..", "..", "004_EvtaRioServerWS", "src", "bin", "Debug"))
        Dim start As New ProcessStartInfo("mono-service", String.Format("--no-daemon -l:{0} -d:{1} -m:EvtaRioServerTest EvtaRioServerWS.exe", Path.Combine(calendars, "lock"), bin))
        start.UseShellExecute = False
        Dim service As Process = Process.Start(start)
        Try
            Assert.True(Until(Function() CInt(Scalar(String.Format("SELECT count(*) FROM LogLines WHERE LogLineName = 'Windows Service Started' AND LogLineSys > {0}", before))) = 3, 60))
            Assert.True(Until(AddressOf ChatAnswers, 20))
            Assert.True(Until(Function() Scalar("SELECT LastRuntime FROM ScheduleActions WHERE ScheduleActionSys = " & CStr(task)) IsNot DBNull.Value, 40))
            Assert.Equal("marked", Scalar("SELECT SiteShortName FROM Sites WHERE SiteSys = 100000"))
        Finally
            Process.Start("kill", "-TERM " & service.Id).WaitForExit()
            Assert.True(service.WaitForExit(30000))
        End Try
        Assert.False(ChatAnswers())
        Assert.Equal(1, CInt(Scalar(String.Format("SELECT count(*) FROM LogLines WHERE LogLineName = 'Chat Service is stopped' AND LogLineSys > {0}", before))))
    End Sub

    <Fact>
    Public Sub TheExchangeSyncAddsChangesAndRemovesFutureStatusesFromTheCalendars()
        Dim org As Integer = NewOrganization("Calendar Org")
        Dim busy As Object = Scalar(String.Format("INSERT INTO Statuses (OrganizationSys, Status) VALUES ({0}, 'In a meeting') RETURNING StatusSys", org))
        Dim contact As Object = Scalar(String.Format("INSERT INTO Contacts (OrganizationSys, FirstName, LastName, EmailAddress) VALUES ({0}, 'Ann', 'Lee', 'ann@calendar.test') RETURNING ContactSys", org))
        Scalar(String.Format("INSERT INTO Users (ContactSys, UserName) VALUES ({0}, 'ann') RETURNING UserSys", contact))
        Scalar(String.Format("INSERT INTO EXTemplates (OrganizationSys, AutoBusySync, AutoBusySyncStatus, NumberOfDays) VALUES ({0}, true, {1}, 7) RETURNING OrganizationSys", org, busy))
        Dim day As Date = Date.Today.AddDays(1)
        Dim moved As Object = Scalar(String.Format("INSERT INTO FutureStatuses (ContactSys, StatusSys, StartDate, DateReturning, OutlookEntryID) VALUES ({0}, {1}, '{2:yyyy-MM-dd} 13:00', '{2:yyyy-MM-dd} 14:00', 'MEET-2') RETURNING FutureStatusSys", contact, busy, day))
        Scalar(String.Format("INSERT INTO FutureStatuses (ContactSys, StatusSys, StartDate, DateReturning, OutlookEntryID) VALUES ({0}, {1}, '{2:yyyy-MM-dd} 08:00', '{2:yyyy-MM-dd} 09:00', 'GONE-3') RETURNING FutureStatusSys", contact, busy, day))
        File.WriteAllLines(Path.Combine(calendars, "ann@calendar.test"), {
            String.Format("NEW-1{0}{1:yyyy-MM-dd} 09:00{0}{1:yyyy-MM-dd} 10:00{0}Review{0}Room 1{0}Busy{0}Normal", vbTab, day),
            String.Format("MEET-2{0}{1:yyyy-MM-dd} 15:00{0}{1:yyyy-MM-dd} 16:30{0}Board{0}{0}Busy{0}Normal", vbTab, day)})
        Dim service As New EvtaRioServerService
        service.CreateSettingsAndDataAccess()
        Dim sync As New ExchangeSync(service)

        sync.LoadAutoSync()
        Dim action As IScheduleAction = service.ScheduledTasks.Engine.GetActions().OfType(Of EXScheduleAction)().Single()
        service.ScheduledTasks.Engine.RunAction(action)

        Dim statuses As DataTable = DataAccess.ExecuteCommand("SELECT FutureStatusSys, OutlookEntryID, StartDate, DateReturning, Comment FROM FutureStatuses WHERE ContactSys = " & CStr(contact) & " ORDER BY OutlookEntryID").Tables(0)
        Assert.Equal({"MEET-2", "NEW-1"}, statuses.AsEnumerable().Select(Function(r) r.Field(Of String)("OutlookEntryID")).ToArray())
        Assert.Equal(moved, statuses.Rows(0)("FutureStatusSys"))
        Assert.Equal(day.AddHours(15), statuses.Rows(0)("StartDate"))
        Assert.Equal(day.AddHours(9), statuses.Rows(1)("StartDate"))
        Assert.Equal("Review", statuses.Rows(1)("Comment"))
        Assert.Equal("1 Users Synchronized", Scalar(String.Format("SELECT Message FROM LogHeaders WHERE LogHeaderTypeSys = 11 AND DetailsSys = {0} ORDER BY LogHeaderSys DESC LIMIT 1", org)))
    End Sub

    <Fact>
    Public Sub TheADSyncStopsAtTheLicenceCheckAndLogsIt()
        Dim org As Integer = NewOrganization("Directory Org")
        Scalar(String.Format("INSERT INTO ADTemplateHeaders (OrganizationSys, LicenseKey, ScheduleSys) VALUES ({0}, 'NOT-A-KEY', 2) RETURNING OrganizationSys", org))
        Scalar(String.Format("INSERT INTO ADTemplateLines (OrganizationSys, ADItemTypeSys, ADItemPath) VALUES ({0}, 1, 'LDAP://OU=Staff,DC=corp,DC=test') RETURNING OrganizationSys", org))
        Dim service As New EvtaRioServerService
        service.CreateSettingsAndDataAccess()
        Dim sync As New ActiveDirectorySync(service)

        sync.RefreshADScheduleActions()
        Dim action As ADScheduleAction = service.ScheduledTasks.Engine.GetActions().OfType(Of ADScheduleAction)().Single(Function(a) a.ActionID = org)
        service.ScheduledTasks.Engine.RunAction(action)

        Assert.IsType(Of EBLP.ExpiredException)(action.Error)
        Dim header As DataRow = DataAccess.ExecuteCommand(String.Format("SELECT LogStatusTypeSys, Message FROM LogHeaders WHERE LogHeaderTypeSys = 5 AND DetailsSys = {0}", org)).Tables(0).Rows(0)
        Assert.Equal(CInt(LogStatusType.Failed), header("LogStatusTypeSys"))
        Assert.Contains("Invalid LicenseKey", CStr(header("Message")))
    End Sub
End Class
