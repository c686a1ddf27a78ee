Imports System.IO
Imports Microsoft.Win32

''' <summary>The service's schedule engine with the schedules and tasks of the test database.</summary>
Public Class ScheduleEngineTests
    ''' <summary>
    ''' Registry.SetValue takes the full path with its hive prefix, so the key starts at
    ''' HKEY_LOCAL_MACHINE. The backup test writes its location setting under this key.
    ''' </summary>
    Private Const Root As String = "HKEY_LOCAL_MACHINE\Software\Sytaria\EvtaRioServer\EvtaRio Server Service"
    Private ReadOnly service As New EvtaRioServerService

    ''' <summary>
    ''' xUnit builds a new instance for each test. Clearing the settings cache before the service
    ''' builds its settings and data access means registry values written earlier are read again.
    ''' </summary>
    Public Sub New()
        DALogReport.FileName = Path.Combine(Path.GetTempPath(), "EvtaRioServerWSTestsSession.log")
        DACommonSettings.ClearCache()
        service.CreateSettingsAndDataAccess()
    End Sub

    <Fact>
    Public Sub ASqlTaskRunsWhenItsScheduleFallsDueAndTheRunIsRecorded()
        ' The run-once schedule falls due three seconds from now, which leaves time for Refresh
        ' and Start below. RETURNING hands back the new key, so the task row can point at this
        ' schedule.
        Dim schedule As Object = Fixture.Scalar("INSERT INTO Schedules (ScheduleName, ScheduleTypeSys, RunOnceLaunchDateTime) VALUES ('soon', 2, @p0) RETURNING ScheduleSys", Date.Now.AddSeconds(3))
        Dim task As Object = Fixture.Scalar("INSERT INTO ScheduleActions (ScheduleActionName, ScheduleActionTypeSys, Command, ScheduleSys) VALUES ('mark', 3, @p0, @p1) RETURNING ScheduleActionSys",
                                            "UPDATE Sites SET SiteShortName = 'marked' WHERE SiteSys = 100000", schedule)
        ' Refresh is called before Start so the engine's schedules and actions include the rows
        ' just inserted.
        service.ScheduledTasks.Refresh()

        service.ScheduledTasks.Engine.Start()
        Try
            ' Polls every quarter second, for up to 20 seconds, until the task's LastRuntime is no
            ' longer NULL. The Finally stops the engine even when the wait runs out.
            Assert.True(Until(Function() Fixture.Scalar("SELECT LastRuntime FROM ScheduleActions WHERE ScheduleActionSys = @p0", task) IsNot DBNull.Value, 20))
        Finally
            service.ScheduledTasks.Engine.Stop()
        End Try
        ' This is checked after Stop: the task's SQL must have renamed site 100000.
        Assert.Equal("marked", Fixture.Scalar("SELECT SiteShortName FROM Sites WHERE SiteSys = 100000"))
    End Sub

    <Fact>
    Public Sub AFailingActionEndsInItsErrorAndTheEngineGoesOn()
        ' The first action throws. The test expects the engine to keep that exception on the
        ' action's Error and still run the second action.
        Dim failing As New DispatchQueueScheduleAction With {.ActionID = 1, .ScheduleID = 1, .ActionWork = Sub() Throw New InvalidOperationException("no queue")}
        Dim following As New DispatchQueueScheduleAction With {.ActionID = 2, .ScheduleID = 1, .ActionWork = Sub() Threading.Thread.Sleep(100)}
        Dim actions As New ArrayListSlim(Of IScheduleAction)
        actions.Add(failing)
        actions.Add(following)
        Dim engine As Engine = service.ScheduledTasks.Engine
        ' ActionInvoked signals once per invoked action, so the wait ends only after both actions,
        ' the failing one included, have been invoked.
        Dim finished As New Threading.CountdownEvent(2)
        AddHandler engine.ActionInvoked, Sub(sender, e) finished.Signal()
        ' Both actions carry ScheduleID 1, which ties them to this on-startup schedule.
        engine.UpdateSchedules({New ScheduleOnStartup With {.ScheduleID = 1}})
        engine.UpdateActions(Of DispatchQueueScheduleAction)(actions)

        engine.Start()
        Try
            Assert.True(finished.Wait(TimeSpan.FromSeconds(15)))
        Finally
            engine.Stop()
        End Try
        Assert.Equal("no queue", failing.Error.Message)
        Assert.Null(following.Error)
    End Sub

    <Fact>
    Public Sub TheBackupDatabaseTaskWritesABackupIntoTheLocationSet()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "backup-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        ' The database server writes the file under its own account.
        Process.Start("chmod", "777 " & folder).WaitForExit()
        Registry.SetValue(Root, "DBBackupLocation", folder)
        ' Clearing the cache makes the Refresh below read the new DBBackupLocation instead of a
        ' cached value.
        DACommonSettings.ClearCache()
        service.ScheduledTasks.Refresh()
        Dim backup As SQLScheduleAction = service.ScheduledTasks.Engine.GetActions().OfType(Of SQLScheduleAction)().Single(Function(t) t.ActionName = "Backup Database")

        service.ScheduledTasks.Engine.RunAction(backup)

        Assert.Null(backup.Error)
        ' Passes when any file in the folder contains the lowercase table name scheduleactions
        ' followed by a tab.
        Assert.Contains(Directory.GetFiles(folder), Function(f) File.ReadAllText(f).Contains("scheduleactions" & vbTab))
    End Sub
End Class
