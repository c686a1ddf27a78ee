Imports System.IO
Imports System.Net.Sockets
Imports System.ServiceModel
Imports Microsoft.Win32

''' <summary>The chat service on a free port against the test database, with TCP clients of its own.</summary>
Public Class ChatServiceTests
    Private Const Root As String = "HKEY_LOCAL_MACHINE\Software\Sytaria\EvtaRioServer\EvtaRio Server Service"
    ''' <summary>
    ''' A random port in 50000 to 59999 per test instance, written as ChatTCPPort; the WCF test also
    ''' uses the port one above it.
    ''' </summary>
    Private ReadOnly chatPort As Integer = New Random().Next(50000, 60000)
    ''' <summary>
    ''' GetTempFileName creates an empty file; the constructor writes a line record to it, the call
    ''' tests append records, and its path reaches the service through ATAPI_LINES_FILE.
    ''' </summary>
    Private ReadOnly lines As String = Path.GetTempFileName()

    ''' <summary>A chat user's connection: everything it receives, as messages.</summary>
    Private Class ChatClient
        Implements IDisposable
        Private ReadOnly client As TcpClient
        ''' <summary>
        ''' Keeps received text that does not yet end in an end tag, since one TCP read can split a
        ''' message.
        ''' </summary>
        Private ReadOnly buffer As New Text.StringBuilder
        ''' <summary>
        ''' Both the reader thread and WaitFor lock this list, and the same lock guards buffer.
        ''' </summary>
        Public ReadOnly Received As New List(Of ChatMessage)
        ''' <summary>
        ''' Set when the read loop ends, either because the server closed the socket or because the
        ''' stream failed; the disconnect test polls it.
        ''' </summary>
        Public Closed As Boolean

        Public Sub New(ByVal port As Integer)
            client = New TcpClient("127.0.0.1", port)
            ' A background thread, so a read that never returns does not keep the process alive.
            Dim reader As New Threading.Thread(AddressOf Read) With {.IsBackground = True}
            reader.Start()
        End Sub

        Private Sub Read()
            ' VB array bounds are inclusive, so this holds 65536 bytes.
            Dim bytes(65535) As Byte
            Try
                Do
                    Dim count As Integer = client.GetStream().Read(bytes, 0, bytes.Length)
                    If count = 0 Then Exit Do
                    SyncLock Received
                        buffer.Append(Text.Encoding.UTF8.GetString(bytes, 0, count))
                        Dim pending As String = buffer.ToString()
                        ' Only text up to the last end tag is parsed: with two whole messages and
                        ' half a third pending, complete holds the first two and the half stays in
                        ' buffer for the next read.
                        Dim last As Integer = pending.LastIndexOf(ChatMessage.EndTag)
                        ' No whole message yet, so the partial text stays and the loop reads
                        ' again.
                        If last < 0 Then Continue Do
                        Dim complete As String = pending.Substring(0, last + ChatMessage.EndTag.Length)
                        buffer.Remove(0, complete.Length)
                        For Each message As ChatMessage In ChatMessage.Extract(complete)
                            Received.Add(message)
                        Next
                    End SyncLock
                Loop
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is ObjectDisposedException
            End Try
            Closed = True
        End Sub

        Public Sub Send(ByVal message As ChatMessage)
            ' Generate picks the wire form from the message's ChatVersion, which the two-user test
            ' checks on both ends.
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
                    ' Searches every message received so far, so one that arrived before the wait
                    ' began is still found.
                    Dim found As ChatMessage = Received.FirstOrDefault(match)
                    If found IsNot Nothing Then Return found
                End SyncLock
                ' Nothing after 15 seconds, which is why callers assert NotNull on the result.
                If Date.Now > giveUp Then Return Nothing
                ' Sleeps outside the lock so Read can add messages meanwhile.
                Threading.Thread.Sleep(100)
            Loop
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Closing makes the pending read fail, which ends the reader thread and sets Closed.
            client.Close()
        End Sub
    End Class

    ''' <summary>
    ''' Duplex callback for the WCF test; only the online-users answer is recorded and every other
    ''' callback is ignored.
    ''' </summary>
    Private Class Monitor
        Implements IChatServiceCallback
        Public ReadOnly Online As New List(Of UserChatSession)
        Public ReadOnly Answered As New Threading.ManualResetEventSlim

        Public Sub GetOnlineUsersResult(ByVal part As Integer, ByVal users As List(Of UserChatSession)) Implements IChatServiceCallback.GetOnlineUsersResult
            ' Parts add up in Online, but Answered is released by the first part to arrive.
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
        ' Each value goes through CInt and is written as a DWORD: FirstRun off, chat and TAPI on,
        ' and the port chosen above.
        For Each pair As String() In {({"FirstRun", "0"}), ({"ChatTCPPort", CStr(chatPort)}), ({"ChatEnabled", "1"}), ({"TAPIEnabled", "1"}), ({"LogChatEnabled", "1"})}
            Registry.SetValue(Root, pair(0), CInt(pair(1)), RegistryValueKind.DWord)
        Next
        ' The same provider name is the second field of the line record written below.
        Registry.SetValue(Root, "TAPITSPProviderName", "Test TSP")
        DACommonSettings.ClearCache()
        ' All chats started by these tests use this shared connection string to the local test
        ' database.
        DataAccess.ConnectionString = DataAccess.FormatConnectionString("127.0.0.1", "BrideRel", "admin", "")
        ' One tab-separated line record listing extensions 201 and 202, the ones the call tests
        ' use; vbLf ends each record.
        File.WriteAllText(lines, "line" & vbTab & "Test TSP" & vbTab & "Line 1" & vbTab & "201,202" & vbLf)
        ' Set on the process before any chat starts, so every ChatService started afterwards sees
        ' it.
        Environment.SetEnvironmentVariable("ATAPI_LINES_FILE", lines)
    End Sub

    ''' <summary>
    ''' Created by the first NewContact of a test and reused, so that test's contacts share one
    ''' organization.
    ''' </summary>
    Private org As Object

    ''' <summary>A contact of the test's organization, its ContactSys.</summary>
    Private Function NewContact(ByVal firstName As String, ByVal ext As String) As Integer
        If org Is Nothing Then org = Fixture.Scalar("INSERT INTO Organizations (OrganizationName, OrganizationKey) VALUES ('Chat Org', 'k') RETURNING OrganizationSys")
        Return CInt(Fixture.Scalar("INSERT INTO Contacts (OrganizationSys, FirstName, Ext) VALUES (@p0, @p1, @p2) RETURNING ContactSys", org, firstName, ext))
    End Function

    Private Shared Function Flag(ByVal column As String, ByVal contact As Integer) As Boolean
        ' The column name is joined into the SQL text; callers pass only ChatStatus and
        ' TAPIActive.
        Return CBool(Fixture.Scalar("SELECT " & column & " FROM Contacts WHERE ContactSys = @p0", contact))
    End Function

    ''' <summary>The chat service of a service built from the test settings, started.</summary>
    Private Shared Function StartChat() As ChatService
        ' A new service for each chat, so it reads the settings this instance's constructor wrote.
        Dim service As New EvtaRioServerService
        service.CreateSettingsAndDataAccess()
        Dim chat As New ChatService(service)
        chat.Start()
        Return chat
    End Function

    ''' <summary>Logs in with a V1 connection request, as chat clients send it, naming the client's chat version.</summary>
    Private Shared Function Login(ByVal client As ChatClient, ByVal contact As Integer, ByVal fullName As String, ByVal userName As String, ByVal version As String, ByVal ext As String) As ChatMessage
        ' Pipe-separated fields with the text after "<=>": contact 12, user "ann", name "Ann Lee",
        ' extension "" and version "1.0" give "CONNECTIONREQUEST|<now>|0|ann|Ann Lee|12||1|Chat
        ' Org||||||1.0<=>hello".
        client.Send(String.Format("<MSG_STRING>CONNECTIONREQUEST|{0}|0|{1}|{2}|{3}||1|Chat Org|||||{4}|{5}<=>hello</MSG_STRING>", Date.Now, userName, fullName, contact, ext, version))
        ' Nothing if no acceptance arrives within WaitFor's 15 seconds.
        Return client.WaitFor(Function(m) m.Message = ChatMessage.ConnectionAccepted)
    End Function

    Private Shared Function Message(ByVal fromContact As Integer, ByVal fullName As String, ByVal userName As String, ByVal text As String, ByVal version As Integer, ByVal toUser As String) As ChatMessage
        Dim result As ChatMessage = ChatMessage.Create(ChatMessageType.Message, Nothing, fromContact, fullName, userName, text)
        ' Only the major number is taken, so 1 becomes version 1.0.
        result.ChatVersion = New Version(version, 0)
        result.ToUserName.Add(toUser)
        Return result
    End Function

    ''' <summary>Runs the work with the chat service started and one user, "ann" of the given client version and extension, logged in.</summary>
    Private Sub WithAnn(ByVal version As String, ByVal ext As String, ByVal work As Action(Of ChatClient, Integer))
        ' The contact row exists before the chat starts and before ann logs in.
        Dim ann As Integer = NewContact("Ann", ext)
        Dim chat As ChatService = StartChat()
        Try
            Using annClient As New ChatClient(chatPort)
                Assert.NotNull(Login(annClient, ann, "Ann Lee", "ann", version, ext))
                work(annClient, ann)
            End Using
        Finally
            ' Runs even when the work fails; by then Using has already closed ann's socket.
            chat.Stop()
        End Try
    End Sub

    Private Sub AppendCall(ByVal address As String, ByVal callId As Integer, ByVal state As String)
        ' Appends a tab-separated call record for the address, id and state; a later record with
        ' the same id and a new state, as in the Disconnected step, follows that same call.
        File.AppendAllText(lines, String.Join(vbTab, "call", address, CStr(callId), state, "5557654321", "Caller", address, "") & vbLf)
    End Sub

    <Fact>
    Public Sub TwoUsersTalkEachInTheFormOfTheirClient()
        Dim bob As Integer = NewContact("Bob", "")
        WithAnn("1.0", "",
            Sub(annClient, ann)
                Using bobClient As New ChatClient(chatPort)
                    Assert.NotNull(Login(bobClient, bob, "Bob Ng", "bob", "2.0", ""))

                    ' Ann sends as version 1 and bob receives as version 2, and the opposite on
                    ' the reply; the raw forms are checked at the end.
                    annClient.Send(Message(ann, "Ann Lee", "ann", "hello bob", 1, "bob"))
                    Dim atBob As ChatMessage = bobClient.WaitFor(Function(m) m.Message = "hello bob")
                    bobClient.Send(Message(bob, "Bob Ng", "bob", "hi ann", 2, "ann"))
                    Dim atAnn As ChatMessage = annClient.WaitFor(Function(m) m.Message = "hi ann")
                    ' A pipe inside the text checks that the pipe-separated version 1 form still
                    ' delivers it whole.
                    bobClient.Send(Message(bob, "Bob Ng", "bob", "pick 1|2", 2, "ann"))
                    Assert.NotNull(annClient.WaitFor(Function(m) m.Message = "pick 1|2"))

                    Assert.StartsWith("<MSG_STRING>" & ChatMessage.ModeXML, atBob.RawMessage)
                    Assert.StartsWith("<MSG_STRING>MESSAGE|", atAnn.RawMessage)
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub AUserIsOnlineWhileConnectedAndOfflineOnceGone()
        WithAnn("1.0", "",
            Sub(annClient, ann)
                Assert.True(Flag("ChatStatus", ann))
                ' Ann's socket is dropped without any logout message, and ChatStatus must still
                ' turn false.
                annClient.Dispose()
                Assert.True(Until(Function() Not Flag("ChatStatus", ann), 15))
            End Sub)
    End Sub

    <Fact>
    Public Sub AMessageToAnOfflineUserComesBackAsANotice()
        WithAnn("1.0", "",
            Sub(annClient, ann)
                annClient.Send(Message(ann, "Ann Lee", "ann", "anyone?", 1, "carl"))
                ' No one named carl has logged in, so the notice goes back to the sender.
                Assert.NotNull(annClient.WaitFor(Function(m) m.Message IsNot Nothing AndAlso m.Message.Contains("appears to be offline")))
            End Sub)
    End Sub

    <Fact>
    Public Sub APingIsAnsweredWithAPongOnItsConnection()
        WithAnn("2.0", "",
            Sub(annClient, ann)
                Dim ping As ChatMessage = ChatMessage.Create(ChatMessageType.Ping, Nothing, ann, "Ann Lee", "ann")
                ping.ChatVersion = New Version(2, 0)
                annClient.Send(ping)
                ' The pong must come back on ann's own connection.
                Assert.NotNull(annClient.WaitFor(Function(m) m.ChatMessageType = ChatMessageType.Pong))
            End Sub)
    End Sub

    <Fact>
    Public Sub ACallReachesTheUserOfItsExtensionOrElseTheDatabase()
        Dim desk As Integer = NewContact("Desk", "202")
        WithAnn("1.0", "201",
            Sub(annClient, ann)
                ' Ann logged in with extension 201, so a call on that address reaches her socket
                ' as a TAPI message.
                AppendCall("201", 11, "Connected")
                Assert.NotNull(annClient.WaitFor(Function(m) m.ChatMessageType = ChatMessageType.TAPI))
                ' Extension 202 belongs to Desk, who has no connection, so the call shows up only
                ' as the TAPIActive flag.
                AppendCall("202", 12, "Connected")
                Assert.True(Until(Function() Flag("TAPIActive", desk), 15))
            End Sub)
    End Sub

    <Fact>
    Public Sub ACallInProgressWhenTheChatStartsIsFollowedToItsEnd()
        Dim desk As Integer = NewContact("Desk", "202")
        ' Written before the chat starts, so the call is already connected when the chat reads the
        ' file.
        AppendCall("202", 21, "Connected")
        Dim chat As ChatService = StartChat()
        Try
            Assert.True(Until(Function() Flag("TAPIActive", desk), 15))
            ' The same call id with a new state, which must clear the flag.
            AppendCall("202", 21, "Disconnected")
            Assert.True(Until(Function() Not Flag("TAPIActive", desk), 15))
        Finally
            chat.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub AMonitorListsTheOnlineUsersAndDisconnectsOneOverWcf()
        Dim chat As ChatService = StartChat()
        Dim wcfPort As Integer = chatPort + 1
        ' The host wraps the running chat instance, so the monitor sees this chat's sessions.
        Dim host As New ServiceHost(chat, New Uri(String.Format("net.tcp://localhost:{0}/EvtaRioServer/", wcfPort)))
        host.AddServiceEndpoint(GetType(IChatService), New NetTcpBinding(SecurityMode.None), "ChatService")
        OnOwnThread(AddressOf host.Open)
        Try
            Using user As New ChatClient(chatPort)
                ' Contact key 77 has no Contacts row inserted for it.
                Assert.NotNull(Login(user, 77, "Dee Moe", "dee", "2.0", ""))
                OnOwnThread(
                    Sub()
                        Dim monitor As New Monitor
                        Dim factory As New DuplexChannelFactory(Of IChatService)(New InstanceContext(monitor), New NetTcpBinding(SecurityMode.None),
                                                                                String.Format("net.tcp://localhost:{0}/EvtaRioServer/ChatService", wcfPort))
                        Dim proxy As IChatService = factory.CreateChannel()
                        proxy.RegisterCallback()
                        Assert.True(proxy.IsRegistered())
                        Assert.True(proxy.IsChatServiceRunning())
                        proxy.GetOnlineUsers()
                        Assert.True(monitor.Answered.Wait(TimeSpan.FromSeconds(15)))
                        ' Single fails unless dee is listed exactly once.
                        Dim dee As UserChatSession = monitor.Online.Single(Function(u) u.UserName = "dee")

                        ' Disconnects by the socket id from the listing; the server closing dee's
                        ' connection ends the reader and sets Closed.
                        proxy.DisconnectUser(New List(Of Guid) From {dee.SocketID})
                        Assert.True(Until(Function() user.Closed, 15))
                        factory.Close()
                    End Sub)
            End Using
        Finally
            ' The host is closed on its own thread before the chat is stopped.
            OnOwnThread(AddressOf host.Close)
            chat.Stop()
        End Try
    End Sub
End Class
