Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.ServiceModel
Imports Microsoft.Win32
Imports WSCommon

''' <summary>The admin program's services and the e-mail dispatch queue, through the service's own objects.</summary>
Public Class AdminServiceTests
    Implements IScheduledTasksCallback
    ''' <summary>
    ''' The service's settings key; the constructor writes its DWORD values here before the service
    ''' builds its settings.
    ''' </summary>
    Private Const Root As String = "HKEY_LOCAL_MACHINE\Software\Sytaria\EvtaRioServer\EvtaRio Server Service"
    Private ReadOnly service As New EvtaRioServerService
    Private ReadOnly results As New List(Of String)
    ''' <summary>
    ''' Filled by GetSQLScheduleActionResult, so it stays Nothing until the service answers.
    ''' </summary>
    Private tasks As ScheduleActionInfo()
    ''' <summary>
    ''' Set by either callback and never reset in this class, so a wait on it only learns that some
    ''' answer arrived.
    ''' </summary>
    Private ReadOnly answered As New Threading.ManualResetEventSlim

    Public Sub New()
        DALogReport.FileName = Path.Combine(Path.GetTempPath(), "EvtaRioServerWSTestsSession.log")
        ' Each value is converted with CInt and written as a DWORD, e.g. {"SMTPEnabled", "1"}
        ' becomes DWORD 1; the retry count of 1 is what the retry test's expected count of 2 goes
        ' with.
        For Each pair As String() In {({"SMTPEnabled", "1"}), ({"EmailRetryNumberAfterFailure", "1"}), ({"LogEmailEnabled", "1"}), ({"ForceEmailsToAddress", "0"}), ({"LogChatEnabled", "1"})}
            Registry.SetValue(Root, pair(0), CInt(pair(1)), RegistryValueKind.DWord)
        Next
        ' Loopback is where SmtpSink listens; in the test that starts no sink, nothing answers on
        ' port 25 and every send fails.
        Registry.SetValue(Root, "SMTPServer", "127.0.0.1")
        DACommonSettings.ClearCache()
        ' Runs after the registry writes and the cache clear, so the service's data access and
        ' settings see the values above.
        service.CreateSettingsAndDataAccess()
    End Sub

    Public Sub GetSQLScheduleActionResult(ByVal SQLActionList() As ScheduleActionInfo) Implements IScheduledTasksCallback.GetSQLScheduleActionResult
        tasks = SQLActionList
        answered.Set()
    End Sub

    Public Sub RunScheduleActionResult(ByVal actionSys As Integer, ByVal msg As String, ByVal hasError As Boolean) Implements IScheduledTasksCallback.RunScheduleActionResult
        SyncLock results
            ' Results are stored as "actionSys|hasError|msg", e.g. action 7 failing gives
            ' "7|True|..."; the lock keeps callbacks on another thread from racing the test's
            ' reads.
            results.Add(String.Format("{0}|{1}|{2}", actionSys, hasError, msg))
        End SyncLock
        answered.Set()
    End Sub

    ''' <summary>An SMTP server on 127.0.0.1:25 that takes one message and keeps its text.</summary>
    Private Shared Function SmtpSink(ByVal received As Text.StringBuilder) As Threading.Thread
        ' Started before the thread so the port is already accepting when the caller goes on to
        ' trigger a send.
        Dim listener As New TcpListener(IPAddress.Loopback, 25)
        listener.Start()
        Dim sink As New Threading.Thread(
            Sub()
                ' Serves a single connection; once it ends the listener is stopped, so a second
                ' send would find no server.
                Using client As TcpClient = listener.AcceptTcpClient(), stream As NetworkStream = client.GetStream()
                    Dim reader As New StreamReader(stream), writer As New StreamWriter(stream) With {.AutoFlush = True, .NewLine = vbCrLf}
                    writer.WriteLine("220 sink ready")
                    Dim inData As Boolean = False
                    Do
                        Dim line As String = reader.ReadLine()
                        If line Is Nothing Then Exit Do
                        ' Between DATA and a lone "." every line is message text; the "." ends the
                        ' message with a 250 and returns to command mode.
                        If inData Then
                            If line = "." Then
                                inData = False
                                writer.WriteLine("250 queued")
                            Else
                                received.AppendLine(line)
                            End If
                        ElseIf line.StartsWith("DATA", StringComparison.OrdinalIgnoreCase) Then
                            inData = True
                            writer.WriteLine("354 go ahead")
                        ElseIf line.StartsWith("QUIT", StringComparison.OrdinalIgnoreCase) Then
                            writer.WriteLine("221 bye")
                            Exit Do
                        Else
                            ' Any other command gets a plain 250, so the client's envelope steps
                            ' all succeed.
                            writer.WriteLine("250 ok")
                        End If
                    Loop
                End Using
                listener.Stop()
            End Sub)
        sink.Start()
        ' The caller joins this thread to know the one session is over and the text is complete.
        Return sink
    End Function

    Private Function QueueEmail(ByVal subject As String, ByVal toAddress As String) As Integer
        service.DataAccess.InsertUpdateDispatchQueueEmail(Nothing, 1, toAddress, "service@example.test", Subject:=subject, Message:="The report is ready.")
        ' Finds the row by subject, which callers make unique with a GUID suffix, and returns its
        ' key for the status helpers.
        Return CInt(Fixture.Scalar("SELECT DispatchQueueSys FROM DispatchQueue WHERE Subject = @p0", subject))
    End Function

    Private Shared Function JobStatus(ByVal sys As Integer) As Integer
        Return CInt(Fixture.Scalar("SELECT Status FROM DispatchQueue WHERE DispatchQueueSys = @p0", sys))
    End Function

    Private Shared Function JobMessage(ByVal sys As Integer) As String
        Return CStr(Fixture.Scalar("SELECT StatusMessage FROM DispatchQueue WHERE DispatchQueueSys = @p0", sys))
    End Function

    ''' <summary>Hosts the service's ScheduledTasks on a TCP port and hands a registered client of it to the work.</summary>
    Private Sub WithScheduledTasksClient(ByVal work As Action(Of IScheduledTasks))
        ' The tests insert their task rows before calling this, so Refresh runs after those rows
        ' exist.
        service.ScheduledTasks.Refresh()
        ' Random.Next excludes its upper bound, so the port lies in 30000 to 39999.
        Dim address As String = String.Format("net.tcp://localhost:{0}/EvtaRioServer/ScheduledTasks", New Random().Next(30000, 40000))
        ' The host is given the existing ScheduledTasks object as its instance, so the client
        ' reaches the same engine the test set up.
        Dim host As New ServiceHost(service.ScheduledTasks)
        host.AddServiceEndpoint(GetType(IScheduledTasks), New NetTcpBinding(SecurityMode.None), address)
        OnOwnThread(
            Sub()
                host.Open()
                ' InstanceContext(Me) makes this test object the duplex callback, so the service's
                ' answers land in the two callback methods above.
                Dim factory As New DuplexChannelFactory(Of IScheduledTasks)(New InstanceContext(Me), New NetTcpBinding(SecurityMode.None), address)
                Dim proxy As IScheduledTasks = factory.CreateChannel()
                ' Registering comes first because the service answers requests through the
                ' registered callback, not through return values.
                proxy.RegisterCallback()
                work(proxy)
                factory.Close()
                host.Close()
            End Sub)
    End Sub

    Private Shared Function NewTask(ByVal name As String, ByVal command As String, ByVal scheduleSys As Object) As Integer
        ' Returns the new ScheduleActionSys through RETURNING; the schedule key is an Object so a
        ' key straight from Fixture.Scalar can be passed on.
        Return CInt(Fixture.Scalar("INSERT INTO ScheduleActions (ScheduleActionName, ScheduleActionTypeSys, Command, ScheduleSys) VALUES (@p0, 3, @p1, @p2) RETURNING ScheduleActionSys", name, command, scheduleSys))
    End Function

    <Fact>
    Public Sub TheCheckQueueActionSendsAQueuedEmailAndMarksAnUnaddressableOneErrored()
        Dim subject As String = "Report " & Guid.NewGuid().ToString("N")
        Dim sent As Integer = QueueEmail(subject, "ann@example.test")
        ' The empty recipient is what makes this job unaddressable.
        Dim unaddressable As Integer = QueueEmail("Nobody " & Guid.NewGuid().ToString("N"), "")
        Dim received As New Text.StringBuilder
        ' The sink starts before the action runs so the send finds a server on port 25.
        Dim sink As Threading.Thread = SmtpSink(received)
        service.ScheduledTasks.Refresh()
        ' Single throws unless the engine holds exactly one DispatchQueueScheduleAction.
        Dim check As IScheduleAction = service.ScheduledTasks.Engine.GetActions().OfType(Of DispatchQueueScheduleAction)().Single()

        service.ScheduledTasks.Engine.RunAction(check)

        ' Only after the session has ended within 20 seconds is the received text complete enough
        ' to check.
        Assert.True(sink.Join(TimeSpan.FromSeconds(20)))
        Assert.Contains("Subject: " & subject, received.ToString())
        Assert.Contains("The report is ready.", received.ToString())
        Assert.Equal(CInt(AvailableStatusTypes.Completed), JobStatus(sent))
        Assert.Equal(StatusMessages.EmailedSuccessfully, JobMessage(sent))
        Assert.Equal(CInt(AvailableStatusTypes.Error), JobStatus(unaddressable))
        Assert.StartsWith(StatusMessages.EmailingFailed, JobMessage(unaddressable))
        ' The unaddressable job's failure is recorded on its queue row, and the action itself
        ' keeps no error.
        Assert.Null(check.Error)
    End Sub

    <Fact>
    Public Sub AnEmailThatCannotBeSentIsTriedAgainThenMarkedErrored()
        Dim sys As Integer = QueueEmail("Unsendable " & Guid.NewGuid().ToString("N"), "ann@example.test")

        ' CheckQueue is called directly, and its outcome is read from the row right after it
        ' returns.
        service.DispatchQueue.CheckQueue()

        Assert.Equal(CInt(AvailableStatusTypes.Error), JobStatus(sys))
        ' The expected count of 2 goes with the EmailRetryNumberAfterFailure value of 1 written in
        ' the constructor.
        Assert.Equal(2, CInt(Fixture.Scalar("SELECT NumberOfRetries FROM DispatchQueue WHERE DispatchQueueSys = @p0", sys)))
        Assert.StartsWith(StatusMessages.EmailingFailed, JobMessage(sys))
    End Sub

    <Fact>
    Public Sub TheAdminsTaskListShowsEachTasksScheduleAndNextRun()
        ' The launch lies three days ahead, so the next run checked below must be more than two
        ' days out; the key comes back as an Object for NewTask.
        Dim schedule As Object = Fixture.Scalar("INSERT INTO Schedules (ScheduleName, ScheduleTypeSys, RunOnceLaunchDateTime, Description) VALUES ('later', 2, @p0, 'Occurs later.') RETURNING ScheduleSys", Date.Now.AddDays(3))
        Dim task As Integer = NewTask("count sites", "SELECT count(*) FROM Sites", schedule)

        WithScheduledTasksClient(
            Sub(proxy)
                proxy.GetSQLScheduleAction()
                ' The list arrives through GetSQLScheduleActionResult, which sets answered; the
                ' wait is bounded at 15 seconds.
                Assert.True(answered.Wait(TimeSpan.FromSeconds(15)))
            End Sub)

        ' Single fails if the task is missing from the list or listed twice.
        Dim listed As ScheduleActionInfo = tasks.Single(Function(t) t.ActionSys = task)
        Assert.Equal("later", listed.ScheduleName)
        Assert.Equal(HelperLibrary.ScheduleEngine.ScheduleType.RunOnce, listed.ScheduleType)
        Assert.True(listed.NextRuntime.Value > Date.Now.AddDays(2))
    End Sub

    <Fact>
    Public Sub ATaskRunAtTheAdminsRequestAnswersWithItsFailure()
        Dim broken As Integer = NewTask("broken", "SELECT * FROM NoSuchTable", 1)

        WithScheduledTasksClient(
            Sub(proxy)
                proxy.RunScheduleAction(broken, 1, "broken")
                Assert.True(answered.Wait(TimeSpan.FromSeconds(15)))
            End Sub)

        ' The match needs hasError True for this task and the table name in lower case as it
        ' appears in the error text.
        Assert.Contains(results, Function(r) r.StartsWith(broken & "|True|") AndAlso r.Contains("nosuchtable"))
    End Sub

    <Fact>
    Public Sub ARestartChatEventRestartsTheChatListener()
        ' A random port in 41000 to 41999; the cache clear below makes ChatService read it.
        Registry.SetValue(Root, "ChatTCPPort", New Random().Next(41000, 42000), RegistryValueKind.DWord)
        DACommonSettings.ClearCache()
        Dim chat As New ChatService(service)
        chat.Start()
        Try
            ' Counts the log rows written when the chat stops, so a restart shows up as exactly
            ' one more.
            Dim stopped As Func(Of Integer) = Function() CInt(Fixture.Scalar("SELECT count(*) FROM LogLines WHERE LogLineName = 'Chat Service is stopped'"))
            Dim before As Integer = stopped()

            service.ServiceInfo.InvokeServiceEvent(ServiceEventType.RestartChat)

            ' One more stop row shows the listener was stopped, and IsRunning shows it came back
            ' up.
            Assert.Equal(before + 1, stopped())
            Assert.True(chat.IsRunning)
            ' The connection is the check: TcpClient throws when nothing listens on the port.
            Dim client As New TcpClient("127.0.0.1", service.EBDataAccess.EvtaRioSettings.ChatTCPPort)
            client.Close()
        Finally
            ' Stops the chat even when an assertion fails, so the port is released.
            chat.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub TheMaintenanceModeIsTheSitesFlag()
        ' Scalar is used here only for the UPDATE's effect, and the flag is set on every Sites
        ' row.
        Fixture.Scalar("UPDATE Sites SET MaintenanceModeEnabled = @p0", True)
        Assert.True(service.ServiceInfo.GetMaintenanceMode())
        Fixture.Scalar("UPDATE Sites SET MaintenanceModeEnabled = @p0", False)
        Assert.False(service.ServiceInfo.GetMaintenanceMode())
    End Sub
End Class
