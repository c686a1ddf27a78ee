Imports System.IO
Imports System.Net.Sockets
Imports System.ServiceModel
Imports Microsoft.Win32

''' <summary>The chat service on a free port against the test database, with TCP clients of its own.</summary>
Public Class ChatServiceTests
    Private Const Root As String = "HKEY_LOCAL_MACHINE\Software\Sytaria\EvtaRioServer\EvtaRio Server Service"
    Private ReadOnly chatPort As Integer = New Random().Next(50000, 60000)
    Private ReadOnly lines As String = Path.GetTempFileName()

    ''' <summary>A chat user's connection: everything it receives, as messages.</summary>
    Private Class ChatClient
        Implements IDisposable
        Private ReadOnly client As TcpClient
        Private ReadOnly buffer As New Text.StringBuilder
        Public ReadOnly Received As New List(Of ChatMessage)
        Public ReadOnly RawReceived As New List(Of String)
        Public Closed As Boolean

        Public Sub New(ByVal port As Integer)
            client = New TcpClient("127.0.0.1", port)
            Dim reader As New Threading.Thread(AddressOf Read) With {.IsBackground = True}
            reader.Start()
        End Sub

        Private Sub Read()
            Dim bytes(65535) As Byte
            Try
                Do
                    Dim count As Integer = client.GetStream().Read(bytes, 0, bytes.Length)
                    If count = 0 Then Exit Do
                    SyncLock Received
                        buffer.Append(Text.Encoding.UTF8.GetString(bytes, 0, count))
                        Dim pending As String = buffer.ToString()
                        Dim last As Integer = pending.LastIndexOf(ChatMessage.EndTag)
                        If last < 0 Then Continue Do
                        Dim complete As String = pending.Substring(0, last + ChatMessage.EndTag.Length)
                        buffer.Remove(0, complete.Length)
                        For Each message As ChatMessage In ChatMessage.Extract(complete)
                            Received.Add(message)
                            RawReceived.Add(message.RawMessage)
                        Next
                    End SyncLock
                Loop
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is ObjectDisposedException
            End Try
            Closed = True
        End Sub

        Public Sub Send(ByVal message As ChatMessage)
            Send(message.Generate())
        End Sub

        Public Sub Send(ByVal raw As String)
            Dim bytes As Byte() = Text.Encoding.UTF8.GetBytes(raw)
            client.GetStream().Write(bytes, 0, bytes.Length)
        End Sub

        Public Function WaitFor(ByVal match As Func(Of ChatMessage, Boolean)) As ChatMessage
            Dim giveUp As Date = Date.Now.AddSeconds(15)
            Do
                SyncLock Received
                    Dim found As ChatMessage = Received.FirstOrDefault(match)
                    If found IsNot Nothing Then Return found
                End SyncLock
                If Date.Now > giveUp Then Return Nothing
                Threading.Thread.Sleep(100)
            Loop
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            client.Close()
        End Sub
    End Class

    Private Class Monitor
        Implements IChatServiceCallback
        Public ReadOnly Online As New List(Of UserChatSession)
        Public ReadOnly Answered As New Threading.ManualResetEventSlim

        Public Sub GetOnlineUsersResult(ByVal part As Integer, ByVal users As List(Of UserChatSession)) Implements IChatServiceCallback.GetOnlineUsersResult
            Online.AddRange(users)
            Answered.Set()
        End Sub
        Public Sub IsRunningChanged(ByVal status As Boolean) Implements IChatServiceCallback.IsRunningChanged
        End Sub
        Public Sub InfoMessage(ByVal msg As List(Of String)) Implements IChatServiceCallback.InfoMessage
        End Sub
        Public Sub StatusAdded(ByVal val As List(Of String), ByVal argb As List(Of Integer)) Implements IChatServiceCallback.StatusAdded
        End Sub
        Public Sub MessageSent(ByVal msg As List(Of ChatMessage), ByVal rawMessage As List(Of String), ByVal toUserNameStr As List(Of String)) Implements IChatServiceCallback.MessageSent
        End Sub
        Public Sub UserChanged(ByVal isOnline As List(Of Boolean), ByVal user As List(Of UserChatSession)) Implements IChatServiceCallback.UserChanged
        End Sub
        Public Sub OfflineUser(ByVal socketIDList As List(Of Guid)) Implements IChatServiceCallback.OfflineUser
        End Sub
    End Class

    Public Sub New()
        DALogReport.FileName = Path.Combine(Path.GetTempPath(), "EvtaRioServerWSTestsSession.log")
        For Each pair As String() In {({"FirstRun", "0"}), ({"ChatTCPPort", CStr(chatPort)}), ({"ChatEnabled", "1"}), ({"TAPIEnabled", "1"}), ({"LogChatEnabled", "1"})}
            Registry.SetValue(Root, pair(0), CInt(pair(1)), RegistryValueKind.DWord)
        Next
        Registry.SetValue(Root, "TAPITSPProviderName", "Test TSP")
        DACommonSettings.ClearCache()
        DataAccess.ConnectionString = DataAccess.FormatConnectionString("127.0.0.1", "BrideRel", "admin", "")
        File.WriteAllText(lines, "line" & vbTab & "Test TSP" & vbTab & "Line 1" & vbTab & "201,202" & vbLf)
        Environment.SetEnvironmentVariable("ATAPI_LINES_FILE", lines)
    End Sub

    Private Shared Function Scalar(ByVal sql As String) As Object
        Return DataAccess.ExecuteCommand(sql).Tables(0).Rows(0)(0)
    End Function

    ''' <summary>Logs in with a V1 connection request, as chat clients send it, naming the client's chat version.</summary>
    Private Shared Function Login(ByVal client As ChatClient, ByVal contact As Integer, ByVal fullName As String, ByVal userName As String, ByVal version As String, ByVal ext As String) As ChatMessage
        client.Send(String.Format("<MSG_STRING>CONNECTIONREQUEST|{0}|0|{1}|{2}|{3}||1|Chat Org|||||{4}|{5}<=>hello</MSG_STRING>", Date.Now, userName, fullName, contact, ext, version))
        Return client.WaitFor(Function(m) m.Message = ChatMessage.ConnectionAccepted)
    End Function

    <Fact>
    Public Sub UsersLogInTalkInTheirOwnFormsHearOfOfflineRecipientsAndCallsAndLogOut()
        Dim org As Object = Scalar("INSERT INTO Organizations (OrganizationName, OrganizationKey) VALUES ('Chat Org', 'k') RETURNING OrganizationSys")
        Dim ann As Integer = CInt(Scalar(String.Format("INSERT INTO Contacts (OrganizationSys, FirstName, Ext) VALUES ({0}, 'Ann', '201') RETURNING ContactSys", org)))
        Dim bob As Integer = CInt(Scalar(String.Format("INSERT INTO Contacts (OrganizationSys, FirstName, Ext) VALUES ({0}, 'Bob', '202x') RETURNING ContactSys", org)))
        Dim desk As Integer = CInt(Scalar(String.Format("INSERT INTO Contacts (OrganizationSys, FirstName, Ext) VALUES ({0}, 'Desk', '202') RETURNING ContactSys", org)))
        Dim service As New EvtaRioServerService
        service.CreateSettingsAndDataAccess()
        Dim chat As New ChatService(service)
        chat.Start()
        Try
            Using annClient As New ChatClient(chatPort), bobClient As New ChatClient(chatPort)
                Assert.NotNull(Login(annClient, ann, "Ann Lee", "ann", "1.0", "201"))
                Assert.NotNull(Login(bobClient, bob, "Bob Ng", "bob", "2.0", "202x"))
                Assert.True(CBool(Scalar("SELECT ChatStatus FROM Contacts WHERE ContactSys = " & ann)))

                Dim hello As ChatMessage = ChatMessage.Create(ChatMessageType.Message, Nothing, ann, "Ann Lee", "ann", "hello bob")
                hello.ChatVersion = New Version(1, 0)
                hello.ToUserName.Add("bob")
                annClient.Send(hello)
                Dim atBob As ChatMessage = bobClient.WaitFor(Function(m) m.Message = "hello bob")
                Assert.NotNull(atBob)
                Assert.StartsWith("<MSG_STRING>" & ChatMessage.ModeXML, atBob.RawMessage)

                Dim answer As ChatMessage = ChatMessage.Create(ChatMessageType.Message, Nothing, bob, "Bob Ng", "bob", "hi ann")
                answer.ChatVersion = New Version(2, 0)
                answer.ToUserName.Add("ann")
                bobClient.Send(answer)
                Dim atAnn As ChatMessage = annClient.WaitFor(Function(m) m.Message = "hi ann")
                Assert.NotNull(atAnn)
                Assert.StartsWith("<MSG_STRING>MESSAGE|", atAnn.RawMessage)

                Dim lost As ChatMessage = ChatMessage.Create(ChatMessageType.Message, Nothing, ann, "Ann Lee", "ann", "anyone?")
                lost.ChatVersion = New Version(1, 0)
                lost.ToUserName.Add("carl")
                annClient.Send(lost)
                Assert.NotNull(annClient.WaitFor(Function(m) m.Message IsNot Nothing AndAlso m.Message.Contains("appears to be offline")))

                Dim ping As ChatMessage = ChatMessage.Create(ChatMessageType.Ping, Nothing, bob, "Bob Ng", "bob")
                ping.ChatVersion = New Version(2, 0)
                bobClient.Send(ping)
                Assert.NotNull(bobClient.WaitFor(Function(m) m.ChatMessageType = ChatMessageType.Pong))

                File.AppendAllText(lines, String.Join(vbTab, "call", "201", "11", "Connected", "5551234567", "Caller One", "201", "") & vbLf)
                Assert.NotNull(annClient.WaitFor(Function(m) m.ChatMessageType = ChatMessageType.TAPI))
                File.AppendAllText(lines, String.Join(vbTab, "call", "202", "12", "Connected", "5557654321", "Caller Two", "202", "") & vbLf)
                Dim giveUp As Date = Date.Now.AddSeconds(15)
                While Not CBool(Scalar("SELECT TAPIActive FROM Contacts WHERE ContactSys = " & desk)) AndAlso Date.Now < giveUp
                    Threading.Thread.Sleep(200)
                End While
                Assert.True(CBool(Scalar("SELECT TAPIActive FROM Contacts WHERE ContactSys = " & desk)))
            End Using
            Dim offlineBy As Date = Date.Now.AddSeconds(15)
            While CBool(Scalar("SELECT ChatStatus FROM Contacts WHERE ContactSys = " & ann)) AndAlso Date.Now < offlineBy
                Threading.Thread.Sleep(200)
            End While
            Assert.False(CBool(Scalar("SELECT ChatStatus FROM Contacts WHERE ContactSys = " & ann)))
        Finally
            chat.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub AMonitorListsTheOnlineUsersAndDisconnectsOneOverWcf()
        Dim service As New EvtaRioServerService
        service.CreateSettingsAndDataAccess()
        Dim chat As New ChatService(service)
        chat.Start()
        Dim wcfPort As Integer = chatPort + 1
        Dim host As New ServiceHost(chat, New Uri(String.Format("net.tcp://localhost:{0}/EvtaRioServer/", wcfPort)))
        host.AddServiceEndpoint(GetType(IChatService), New NetTcpBinding(SecurityMode.None), "ChatService")
        OnOwnThread(AddressOf host.Open)
        Try
            Using user As New ChatClient(chatPort)
                Assert.NotNull(Login(user, 77, "Dee Moe", "dee", "2.0", ""))
                OnOwnThread(Sub()
                Dim monitor As New Monitor
                Dim factory As New DuplexChannelFactory(Of IChatService)(New InstanceContext(monitor), New NetTcpBinding(SecurityMode.None),
                                                                        String.Format("net.tcp://localhost:{0}/EvtaRioServer/ChatService", wcfPort))
                Dim proxy As IChatService = factory.CreateChannel()
                proxy.RegisterCallback()
                Assert.True(proxy.IsRegistered())
                Assert.True(proxy.IsChatServiceRunning())
                proxy.GetOnlineUsers()
                Assert.True(monitor.Answered.Wait(TimeSpan.FromSeconds(15)))
                Dim dee As UserChatSession = monitor.Online.Single(Function(u) u.UserName = "dee")

                proxy.DisconnectUser(New List(Of Guid) From {dee.SocketID})
                Dim giveUp As Date = Date.Now.AddSeconds(15)
                While Not user.Closed AndAlso Date.Now < giveUp
                    Threading.Thread.Sleep(100)
                End While
                Assert.True(user.Closed)
                factory.Close()
                            End Sub)
            End Using
        Finally
            OnOwnThread(AddressOf host.Close)
            chat.Stop()
        End Try
    End Sub
End Class

''' <summary>The manual AD sync over WCF, from a console's own client with its callback object.</summary>
Public Class ManualSyncTests
    Implements IActiveDirecotrySyncCallback
    Private ReadOnly info As New List(Of String)
    Private logHeader As DCLogEntry
    Private ReadOnly logged As New Threading.ManualResetEventSlim

    Public Sub InfoMessage(ByVal msg As String) Implements IActiveDirecotrySyncCallback.InfoMessage
        SyncLock info
            info.Add(msg)
        End SyncLock
    End Sub
    Public Sub LogReady(ByVal header As DCLogEntry, ByVal lines As List(Of DCLogEntry)) Implements IActiveDirecotrySyncCallback.LogReady
        logHeader = header
        logged.Set()
    End Sub
    Public Sub IsRunningChanged(ByVal status As Boolean) Implements IActiveDirecotrySyncCallback.IsRunningChanged
    End Sub
    Public Sub ProgressChanged(ByVal current As Integer, ByVal total As Integer) Implements IActiveDirecotrySyncCallback.ProgressChanged
    End Sub
    Public Sub UserSynchronized(ByVal user As DCSyncUser) Implements IActiveDirecotrySyncCallback.UserSynchronized
    End Sub

    <Fact>
    Public Sub AManualSyncReportsTheLicenceRefusalThroughTheCallbacks()
        DALogReport.FileName = IO.Path.Combine(IO.Path.GetTempPath(), "EvtaRioServerWSTestsSession.log")
        Microsoft.Win32.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Sytaria\EvtaRioServer\EvtaRio Server Service", "LogADSynchronizationEnabled", 1, Microsoft.Win32.RegistryValueKind.DWord)
        DACommonSettings.ClearCache()
        DataAccess.ConnectionString = DataAccess.FormatConnectionString("127.0.0.1", "BrideRel", "admin", "")
        Dim org As Integer = CInt(DataAccess.ExecuteCommand("INSERT INTO Organizations (OrganizationName, OrganizationKey) VALUES ('Manual Org', 'k') RETURNING OrganizationSys").Tables(0).Rows(0)(0))
        Dim service As New EvtaRioServerService
        service.CreateSettingsAndDataAccess()
        Dim sync As New ActiveDirectorySync(service)
        Dim address As String = String.Format("net.tcp://localhost:{0}/EvtaRioServer/", New Random().Next(20000, 30000))
        Dim host As New ServiceModel.ServiceHost(sync, New Uri(address))
        host.AddServiceEndpoint(GetType(IActiveDirecotrySync), New ServiceModel.NetTcpBinding(ServiceModel.SecurityMode.None), "ActiveDirectorySync")
        OnOwnThread(
            Sub()
                host.Open()
                Dim factory As New ServiceModel.DuplexChannelFactory(Of IActiveDirecotrySync)(New ServiceModel.InstanceContext(Me),
                    New ServiceModel.NetTcpBinding(ServiceModel.SecurityMode.None), address & "ActiveDirectorySync")
                Dim proxy As IActiveDirecotrySync = factory.CreateChannel()
                proxy.RegisterCallback()
                Dim template As New DCTemplateHeader With {.OrganizationSys = org, .OrgName = "Manual Org", .LicenseKey = "NOT-A-KEY", .Intranet = 1}
                template.Lines.Add(New DCTemplateLine("LDAP://OU=Staff,DC=corp,DC=test", 1))
                proxy.InitManualSync(template)
                proxy.StartManualSync()
                logged.Wait(TimeSpan.FromSeconds(20))
                factory.Close()
                host.Close()
            End Sub)
        Assert.True(logged.IsSet)
        Assert.Contains("Synchronization Finished", info)
        Assert.Equal(org, logHeader.DetailsSys)
        Assert.Equal(LogStatusType.Failed.ToString(), logHeader.Items(2))
        Assert.Contains("Invalid LicenseKey", logHeader.Items(3))
    End Sub
End Class
