Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.ServiceModel
Imports Microsoft.Win32
Imports WSCommon

''' <summary>The admin program's services and the e-mail dispatch queue, through the service's own objects.</summary>
Public Class AdminServiceTests
    Implements IScheduledTasksCallback
    Private Const Root As String = "HKEY_LOCAL_MACHINE\Software\Sytaria\EvtaRioServer\EvtaRio Server Service"
    Private ReadOnly service As New EvtaRioServerService
    Private ReadOnly results As New List(Of String)
    Private tasks As ScheduleActionInfo()
    Private ReadOnly answered As New Threading.ManualResetEventSlim

    Public Sub New()
        DALogReport.FileName = Path.Combine(Path.GetTempPath(), "EvtaRioServerWSTestsSession.log")
        For Each pair As String() In {({"SMTPEnabled", "1"}), ({"EmailRetryNumberAfterFailure", "1"}), ({"LogEmailEnabled", "1"}), ({"ForceEmailsToAddress", "0"}), ({"LogChatEnabled", "1"})}
            Registry.SetValue(Root, pair(0), CInt(pair(1)), RegistryValueKind.DWord)
        Next
        Registry.SetValue(Root, "SMTPServer", "127.0.0.1")
        DACommonSettings.ClearCache()
        service.CreateSettingsAndDataAccess()
    End Sub

    Public Sub GetSQLScheduleActionResult(ByVal SQLActionList() As ScheduleActionInfo) Implements IScheduledTasksCallback.GetSQLScheduleActionResult
        tasks = SQLActionList
        answered.Set()
    End Sub

    Public Sub RunScheduleActionResult(ByVal actionSys As Integer, ByVal msg As String, ByVal hasError As Boolean) Implements IScheduledTasksCallback.RunScheduleActionResult
        SyncLock results
            results.Add(String.Format("{0}|{1}|{2}", actionSys, hasError, msg))
        End SyncLock
        answered.Set()
    End Sub

    ''' <summary>An SMTP server on 127.0.0.1:25 that takes one message and keeps its text.</summary>
    Private Shared Function SmtpSink(ByVal received As Text.StringBuilder) As Threading.Thread
        Dim listener As New TcpListener(IPAddress.Loopback, 25)
        listener.Start()
        Dim sink As New Threading.Thread(
            Sub()
                Using client As TcpClient = listener.AcceptTcpClient(), stream As NetworkStream = client.GetStream()
                    Dim reader As New StreamReader(stream), writer As New StreamWriter(stream) With {.AutoFlush = True, .NewLine = vbCrLf}
                    writer.WriteLine("220 sink ready")
                    Dim inData As Boolean = False
                    Do
                        Dim line As String = reader.ReadLine()
                        If line Is Nothing Then Exit Do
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
                            writer.WriteLine("250 ok")
                        End If
                    Loop
                End Using
                listener.Stop()
            End Sub)
        sink.Start()
        Return sink
    End Function

    Private Function QueueEmail(ByVal subject As String) As Integer
        service.DataAccess.InsertUpdateDispatchQueueEmail(Nothing, 1, "ann@example.test", "service@example.test", Subject:=subject, Message:="The report is ready.")
        Return CInt(DataAccess.ExecuteCommand(String.Format("SELECT DispatchQueueSys FROM DispatchQueue WHERE Subject = '{0}'", subject)).Tables(0).Rows(0)(0))
    End Function

    Private Function CheckQueueAction() As IScheduleAction
        service.ScheduledTasks.Refresh()
        Return service.ScheduledTasks.Engine.GetActions().OfType(Of DispatchQueueScheduleAction)().Single()
    End Function

    Private Shared Function Job(ByVal sys As Integer) As DataRow
        Return DataAccess.ExecuteCommand("SELECT Status, StatusMessage, NumberOfRetries FROM DispatchQueue WHERE DispatchQueueSys = " & sys).Tables(0).Rows(0)
    End Function

    <Fact>
    Public Sub TheCheckQueueActionSendsAQueuedEmailAndMarksItCompleted()
        Dim subject As String = "Report " & Guid.NewGuid().ToString("N")
        Dim sys As Integer = QueueEmail(subject)
        Dim received As New Text.StringBuilder
        Dim sink As Threading.Thread = SmtpSink(received)

        service.ScheduledTasks.Engine.RunAction(CheckQueueAction())

        Assert.True(sink.Join(TimeSpan.FromSeconds(20)))
        Assert.Contains("Subject: " & subject, received.ToString())
        Assert.Contains("The report is ready.", received.ToString())
        Assert.Equal(CInt(AvailableStatusTypes.Completed), Job(sys)("Status"))
        Assert.Equal(StatusMessages.EmailedSuccessfully, Job(sys)("StatusMessage"))
    End Sub

    <Fact>
    Public Sub AnEmailThatCannotBeSentIsTriedAgainThenMarkedErrored()
        Dim sys As Integer = QueueEmail("Unsendable " & Guid.NewGuid().ToString("N"))

        service.DispatchQueue.CheckQueue()

        Assert.Equal(CInt(AvailableStatusTypes.Error), Job(sys)("Status"))
        Assert.Equal(2, Job(sys)("NumberOfRetries"))
        Assert.StartsWith(StatusMessages.EmailingFailed, CStr(Job(sys)("StatusMessage")))
    End Sub

    <Fact>
    Public Sub TheScheduledTasksServiceRunsATaskAndListsItsNextRun()
        Dim schedule As Object = DataAccess.ExecuteCommand(String.Format("INSERT INTO Schedules (ScheduleName, ScheduleTypeSys, RunOnceLaunchDateTime, Description) VALUES ('later', 2, '{0:yyyy-MM-dd HH:mm:ss}', 'Occurs later.') RETURNING ScheduleSys", Date.Now.AddDays(3))).Tables(0).Rows(0)(0)
        Dim task As Integer = CInt(DataAccess.ExecuteCommand(String.Format("INSERT INTO ScheduleActions (ScheduleActionName, ScheduleActionTypeSys, Command, ScheduleSys) VALUES ('count sites', 3, 'SELECT count(*) FROM Sites', {0}) RETURNING ScheduleActionSys", schedule)).Tables(0).Rows(0)(0))
        Dim broken As Integer = CInt(DataAccess.ExecuteCommand(String.Format("INSERT INTO ScheduleActions (ScheduleActionName, ScheduleActionTypeSys, Command, ScheduleSys) VALUES ('broken', 3, 'SELECT * FROM NoSuchTable', {0}) RETURNING ScheduleActionSys", schedule)).Tables(0).Rows(0)(0))
        service.ScheduledTasks.Refresh()
        Dim address As String = String.Format("net.tcp://localhost:{0}/EvtaRioServer/ScheduledTasks", New Random().Next(30000, 40000))
        Dim host As New ServiceHost(service.ScheduledTasks)
        host.AddServiceEndpoint(GetType(IScheduledTasks), New NetTcpBinding(SecurityMode.None), address)
        OnOwnThread(
            Sub()
                host.Open()
                Dim factory As New DuplexChannelFactory(Of IScheduledTasks)(New InstanceContext(Me), New NetTcpBinding(SecurityMode.None), address)
                Dim proxy As IScheduledTasks = factory.CreateChannel()
                proxy.RegisterCallback()
                Assert.True(proxy.IsRegistered())
                proxy.GetSQLScheduleAction()
                Assert.True(answered.Wait(TimeSpan.FromSeconds(15)))
                answered.Reset()
                proxy.RunScheduleAction(task, CInt(schedule), "count sites")
                proxy.RunScheduleAction(broken, CInt(schedule), "broken")
                Dim giveUp As Date = Date.Now.AddSeconds(15)
                While results.Count < 2 AndAlso Date.Now < giveUp
                    Threading.Thread.Sleep(100)
                End While
                factory.Close()
                host.Close()
            End Sub)
        Dim listed As ScheduleActionInfo = tasks.Single(Function(t) t.ActionSys = task)
        Assert.Equal("later", listed.ScheduleName)
        Assert.Equal(HelperLibrary.ScheduleEngine.ScheduleType.RunOnce, listed.ScheduleType)
        Assert.True(listed.NextRuntime.Value > Date.Now.AddDays(2))
        Assert.Contains(String.Format("{0}|False|The task 'count sites' ran successfully.", task), results)
        Assert.Contains(results, Function(r) r.StartsWith(broken & "|True|"))
    End Sub

    <Fact>
    Public Sub ARestartChatEventRestartsTheChatListener()
        Registry.SetValue(Root, "ChatTCPPort", New Random().Next(41000, 42000), RegistryValueKind.DWord)
        DACommonSettings.ClearCache()
        Dim chat As New ChatService(service)
        chat.Start()
        Try
            Dim stopped As Func(Of Integer) = Function() CInt(DataAccess.ExecuteCommand("SELECT count(*) FROM LogLines WHERE LogLineName = 'Chat Service is stopped'").Tables(0).Rows(0)(0))
            Dim before As Integer = stopped()

            service.ServiceInfo.InvokeServiceEvent(ServiceEventType.RestartChat)

            Assert.Equal(before + 1, stopped())
            Assert.True(chat.IsRunning)
            Using client As New TcpClient("127.0.0.1", service.EBDataAccess.EvtaRioSettings.ChatTCPPort)
                Assert.True(client.Connected)
            End Using
        Finally
            chat.Stop()
        End Try
    End Sub
End Class
