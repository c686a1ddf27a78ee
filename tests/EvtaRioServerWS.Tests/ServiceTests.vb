Imports System.IO
Imports System.Net.Sockets
Imports Microsoft.Win32
Imports RenriVio

''' <summary>
''' The service against the test database, with its settings in the test run's Mono registry folder.
''' </summary>
Public Class ServiceTests
    Private Const Root As String = "HKEY_LOCAL_MACHINE\Software\Sytaria\EvtaRioServer\EvtaRio Server Service"
    ''' <summary>
    ''' The GUID makes a new folder for each instance. It serves as the EXServer calendar source and
    ''' holds the mono-service lock file.
    ''' </summary>
    Private ReadOnly calendars As String = Path.Combine(Path.GetTempPath(), "calendars-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Random.Next excludes its upper bound, so the chat port lies between 40000 and 49999.
    ''' </summary>
    Private ReadOnly chatPort As Integer = New Random().Next(40000, 50000)

    Public Sub New()
        DALogReport.FileName = Path.Combine(Path.GetTempPath(), "EvtaRioServerWSTestsSession.log")
        Directory.CreateDirectory(calendars)
        ' Every pair is stored as a DWord, so each value must parse with CInt. The chat port makes
        ' the round trip through CStr and back.
        For Each pair As String() In {({"FirstRun", "0"}), ({"ChatTCPPort", CStr(chatPort)}), ({"EXEnabled", "1"}), ({"ADEnabled", "1"}),
                                      ({"LogScheduleEnabled", "1"}), ({"LogChatEnabled", "1"}), ({"LogEXSynchronizationEnabled", "1"}),
                                      ({"LogADSynchronizationEnabled", "1"})}
            Registry.SetValue(Root, pair(0), CInt(pair(1)), RegistryValueKind.DWord)
        Next
        Registry.SetValue(Root, "EXServer", New Uri(calendars).AbsoluteUri)
        ' OpenSubKey on LocalMachine wants a path below the hive, so everything up to the first
        ' backslash is cut off. Flush asks for the values to be written out before another
        ' process, such as the mono-service run below, reads them.
        Registry.LocalMachine.OpenSubKey(Root.Substring(Root.IndexOf("\"c) + 1)).Flush()
        DACommonSettings.ClearCache()
        ' Points the shared data layer at the test database on the local host.
        DataAccess.ConnectionString = DataAccess.FormatConnectionString("127.0.0.1", "BrideRel", "admin", "")
    End Sub

    Private Shared Function NewOrganization(ByVal name As String) As Integer
        ' Inserts an organization with a fixed key and returns its new OrganizationSys as an
        ' Integer. The tests use it as DetailsSys and ActionID.
        Return CInt(Fixture.Scalar("INSERT INTO Organizations (OrganizationName, OrganizationKey) VALUES (@p0, 'key') RETURNING OrganizationSys", name))
    End Function

    ''' <summary>Whether mono-service has set its SIGTERM handler, which it does once the service's OnStart has returned.</summary>
    Private Shared Function StopsOnTerm(ByVal service As Process) As Boolean
        ' Reads the SigCgt line of /proc/<pid>/status. Substring(7) drops the "SigCgt:" label,
        ' which leaves a hexadecimal mask of the signals the process catches.
        Dim caught As String = File.ReadAllLines("/proc/" & service.Id & "/status").First(Function(line) line.StartsWith("SigCgt:")).Substring(7).Trim()
        ' In that mask, bit n-1 stands for signal n, so bit 14 is signal 15, SIGTERM.
        Return (Convert.ToUInt64(caught, 16) And (1UL << 14)) <> 0
    End Function

    Private Shared Function Answers(ByVal port As Integer) As Boolean
        Try
            ' A completed connect means something is listening. A refused connection raises
            ' SocketException, which maps to False.
            Using client As New TcpClient("127.0.0.1", port)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function

    <Fact>
    Public Sub TheServiceStartsUnderMonoServiceIntoItsOwnLogAndStops()
        ' Takes a baseline of the highest LogLineSys, with coalesce giving 0 on an empty table, so
        ' the counts below see only lines written during this test.
        Dim before As Object = Fixture.Scalar("SELECT coalesce(max(LogLineSys), 0) FROM LogLines")
        Dim bin As String = Path.GetDirectoryName(GetType(EvtaRioServerService).Assembly.Location)
        ' Goes four levels up from the test assembly's folder and into the service project's Debug
        ' output, where the executable and its log file live.
        bin = Path.GetFullPath(Path.Combine(bin, "..", "..", "..", "..", "EvtaRioServerWS", "bin", "Debug"))
        Dim logFile As String = Path.Combine(bin, "DefaultInstanceService.log")
        ' Removing the previous log means the assertions below read only this run's text.
        ' File.Delete does nothing when the file is absent.
        File.Delete(logFile)
        ' --no-daemon keeps mono-service in the foreground, so this Process is the service itself
        ' and its Id is what kill and /proc use. The lock file goes into this test's own folder.
        Dim start As New ProcessStartInfo("mono-service", String.Format("--no-daemon -l:{0} -d:{1} -m:EvtaRioServerTest EvtaRioServerWS.exe", Path.Combine(calendars, "lock"), bin))
        start.UseShellExecute = False
        Dim service As Process = Process.Start(start)
        Try
            ' Waits up to 60 seconds for exactly three 'Windows Service Started' lines newer than
            ' the baseline.
            Assert.True(Until(Function() CInt(Fixture.Scalar("SELECT count(*) FROM LogLines WHERE LogLineName = 'Windows Service Started' AND LogLineSys > @p0", before)) = 3, 60))
            Assert.True(Until(Function() Answers(chatPort), 20))
            ' The AD sync endpoint of App.config is the last host that the start opens.
            Assert.True(Until(Function() Answers(8524), 20))
            ' The TERM handler is in place only after OnStart has returned, so waiting for it
            ' keeps the kill below from arriving mid-start.
            Assert.True(Until(Function() StopsOnTerm(service), 20))
        Finally
            ' The outer WaitForExit waits only for the kill command. The service itself then gets
            ' 30 seconds to exit.
            Process.Start("kill", "-TERM " & service.Id).WaitForExit()
            Assert.True(service.WaitForExit(30000))
        End Try
        ' After the exit the chat port must refuse connections.
        Assert.False(Answers(chatPort))
        ' Exactly one 'Chat Service is stopped' line is expected since the baseline.
        Assert.Equal(1, CInt(Fixture.Scalar("SELECT count(*) FROM LogLines WHERE LogLineName = 'Chat Service is stopped' AND LogLineSys > @p0", before)))
        Dim logged As String = File.ReadAllText(logFile)
        Assert.Contains("[EvtaRio Server Service]: Started", logged)
        Assert.Contains("[EvtaRio Server Service]: Stopped", logged)

        ' With the monitor's port taken, the start ends before the AD sync is made, and the service still stops.
        Dim taken As New TcpListener(Net.IPAddress.Any, 8523)
        ' A listener on 8523 on all addresses holds the port, so the service's own bind on it
        ' fails.
        taken.Start()
        File.Delete(logFile)
        service = Process.Start(start)
        Try
            ' Even after the failed start the TERM handler gets set, so waiting for it shows that
            ' the start has returned.
            Assert.True(Until(Function() StopsOnTerm(service), 60))
            Assert.Contains("Address already in use", File.ReadAllText(logFile))
        Finally
            Process.Start("kill", "-TERM " & service.Id).WaitForExit()
            Assert.True(service.WaitForExit(30000))
            ' Inside the Finally, so the port is freed even when an assertion fails.
            taken.Stop()
        End Try
        Assert.Contains("[EvtaRio Server Service]: Stopped", File.ReadAllText(logFile))
    End Sub

    <Fact>
    Public Sub TheExchangeSyncAddsChangesAndRemovesFutureStatusesFromTheCalendars()
        Dim org As Integer = NewOrganization("Calendar Org")
        Dim busy As Object = Fixture.Scalar("INSERT INTO Statuses (OrganizationSys, Status) VALUES (@p0, 'In a meeting') RETURNING StatusSys", org)
        Dim contact As Object = Fixture.Scalar("INSERT INTO Contacts (OrganizationSys, FirstName, LastName, EmailAddress) VALUES (@p0, 'Ann', 'Lee', 'ann@calendar.test') RETURNING ContactSys", org)
        Fixture.Scalar("INSERT INTO Users (ContactSys, UserName) VALUES (@p0, 'ann')", contact)
        ' The template turns on automatic busy sync with the 'In a meeting' status over a window
        ' of 7 days.
        Fixture.Scalar("INSERT INTO EXTemplates (OrganizationSys, AutoBusySync, AutoBusySyncStatus, NumberOfDays) VALUES (@p0, true, @p1, 7)", org, busy)
        Dim day As Date = Date.Today.AddDays(1)
        Const future As String = "INSERT INTO FutureStatuses (ContactSys, StatusSys, StartDate, DateReturning, OutlookEntryID) VALUES (@p0, @p1, @p2, @p3, @p4) RETURNING FutureStatusSys"
        ' MEET-2 is stored for 13:00 to 14:00 but the calendar has it at 15:00 to 16:30, so the
        ' sync must update it. Its key is kept to show the row survives.
        Dim moved As Object = Fixture.Scalar(future, contact, busy, day.AddHours(13), day.AddHours(14), "MEET-2")
        ' GONE-3 exists only in the database, so the sync must remove it.
        Fixture.Scalar(future, contact, busy, day.AddHours(8), day.AddHours(9), "GONE-3")
        ' Free time and an appointment beyond the template's seven days are not synchronized.
        File.WriteAllLines(Path.Combine(calendars, "ann@calendar.test"), {
            String.Format("NEW-1{0}{1:yyyy-MM-dd} 09:00{0}{1:yyyy-MM-dd} 10:00{0}Review{0}Room 1{0}Busy{0}Normal", vbTab, day),
            String.Format("MEET-2{0}{1:yyyy-MM-dd} 15:00{0}{1:yyyy-MM-dd} 16:30{0}Board{0}{0}Busy{0}Normal", vbTab, day),
            String.Format("FREE-4{0}{1:yyyy-MM-dd} 17:00{0}{1:yyyy-MM-dd} 18:00{0}Gym{0}{0}Free{0}Normal", vbTab, day),
            String.Format("LATE-5{0}{1:yyyy-MM-dd} 09:00{0}{1:yyyy-MM-dd} 10:00{0}Too far{0}{0}Busy{0}Normal", vbTab, day.AddDays(30))})
        Dim service As New EvtaRioServerService
        ' A fresh service reads the registry values set in the constructor, including EXEnabled
        ' and EXServer.
        service.CreateSettingsAndDataAccess()
        Dim sync As New ExchangeSync(service)

        sync.LoadAutoSync()
        ' Single throws unless LoadAutoSync left exactly one EXScheduleAction in the engine.
        Dim action As IScheduleAction = service.ScheduledTasks.Engine.GetActions().OfType(Of EXScheduleAction)().Single()
        service.ScheduledTasks.Engine.RunAction(action)

        Const ofContact As String = " FROM FutureStatuses WHERE ContactSys = @p0 AND OutlookEntryID = @p1"
        ' The ordered string_agg gives "MEET-2,NEW-1": NEW-1 was added, MEET-2 kept, GONE-3
        ' removed, and FREE-4 and LATE-5 never stored.
        Assert.Equal("MEET-2,NEW-1", Fixture.Scalar("SELECT string_agg(OutlookEntryID, ',' ORDER BY OutlookEntryID) FROM FutureStatuses WHERE ContactSys = @p0", contact))
        ' The same FutureStatusSys shows MEET-2 was updated in place rather than deleted and
        ' inserted again.
        Assert.Equal(moved, Fixture.Scalar("SELECT FutureStatusSys" & ofContact, contact, "MEET-2"))
        Assert.Equal(day.AddHours(15), Fixture.Scalar("SELECT StartDate" & ofContact, contact, "MEET-2"))
        Assert.Equal(day.AddHours(9), Fixture.Scalar("SELECT StartDate" & ofContact, contact, "NEW-1"))
        Assert.Equal("Review", Fixture.Scalar("SELECT Comment" & ofContact, contact, "NEW-1"))
        ' Takes the newest type-11 log header for this organization. Only ann's contact belongs to
        ' it, so one user is counted.
        Assert.Equal("1 Users Synchronized", Fixture.Scalar("SELECT Message FROM LogHeaders WHERE LogHeaderTypeSys = 11 AND DetailsSys = @p0 ORDER BY LogHeaderSys DESC LIMIT 1", org))
    End Sub

    <Fact>
    Public Sub TheADSyncStopsAtTheLicenceCheckAndLogsIt()
        Dim org As Integer = NewOrganization("Directory Org")
        ' The header's LicenseKey is one the licence check refuses.
        Fixture.Scalar("INSERT INTO ADTemplateHeaders (OrganizationSys, LicenseKey, ScheduleSys) VALUES (@p0, 'NOT-A-KEY', 2)", org)
        Fixture.Scalar("INSERT INTO ADTemplateLines (OrganizationSys, ADItemTypeSys, ADItemPath) VALUES (@p0, 1, 'LDAP://OU=Staff,DC=corp,DC=test')", org)
        Dim service As New EvtaRioServerService
        service.CreateSettingsAndDataAccess()
        Dim sync As New ActiveDirectorySync(service)

        sync.RefreshADScheduleActions()
        ' Filtering by ActionID = org picks this organization's action among any others the
        ' refresh created.
        Dim action As ADScheduleAction = service.ScheduledTasks.Engine.GetActions().OfType(Of ADScheduleAction)().Single(Function(a) a.ActionID = org)
        service.ScheduledTasks.Engine.RunAction(action)

        ' RunAction returns normally, and the licence exception is kept on the action's Error.
        Assert.IsType(Of EBLP.ExpiredException)(action.Error)
        Assert.Equal(CInt(LogStatusType.Failed), Fixture.Scalar("SELECT LogStatusTypeSys FROM LogHeaders WHERE LogHeaderTypeSys = 5 AND DetailsSys = @p0", org))
        Assert.Contains("Invalid LicenseKey", CStr(Fixture.Scalar("SELECT Message FROM LogHeaders WHERE LogHeaderTypeSys = 5 AND DetailsSys = @p0", org)))
    End Sub
End Class
