Imports System.ServiceModel
Imports System.Drawing
Imports System.Threading
Imports HelperLibrary
Imports GlobalLibrary
Imports DACommon
Imports RenriVio
Imports Winsocks
Imports System.Reflection

''' <summary>
''' Runs a TCP chat relay and telephony event forwarder as one WCF service instance that serves
''' concurrent calls. A listener socket accepts clients into the clients map. Each socket's
''' DataArrival parses ChatMessages and routes them through SendMessage to every session of each
''' recipient. Server broadcasts and TAPI messages are tracked by MessageID until an incoming
''' message with the same ID clears them, or a timer reports them as expired. UI events wait in four
''' queues that tmrCallback flushes in capped batches to the single registered callback, while
''' tmrPingPong pings idle clients and closes silent ones.
''' </summary>
<ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single, ConcurrencyMode:=ConcurrencyMode.Multiple)> _
Public Class ChatService
    Implements IChatService
    ''' <summary>
    ''' The one admin-side callback that receives the queued UI events. It is Nothing when no client
    ''' is registered, and each use checks for that first.
    ''' </summary>
    Private Callback As IChatServiceCallback
    ''' <summary>
    ''' Captured together with Callback so that ChannelClosed can tell whether the channel that
    ''' closed is the one the current callback belongs to.
    ''' </summary>
    Private CallbackChannel As Object
#Region "Fields"
    Private _ServiceData As EvtaRioServerService
    Private WithEvents serverListener As Winsock
    ''' <summary>
    ''' Every accepted client, pairing its session data with its socket. Entries are looked up
    ''' either by socket or by a session built from a socket ID. Its Inserted and Removed events
    ''' attach and detach the per-socket event handlers.
    ''' </summary>
    Private WithEvents clients As New MapArrayListSlim(Of UserChatSession, Winsock)
    ''' <summary>
    ''' Info text for the UI. It is never trimmed: anything beyond one batch stays queued for later
    ''' callback ticks.
    ''' </summary>
    Private infoCallback As New ArrayListSlim(Of String)
    ''' <summary>
    ''' Status lines paired with an ARGB color, such as green for start and stop, gray for logoff,
    ''' red for listener errors and dark red for expired messages. The Inserting event refuses new
    ''' items while status display is off.
    ''' </summary>
    Private WithEvents statusCallback As New ArrayListSlim(Of Item(Of String, Integer))
    ''' <summary>
    ''' Messages queued for display in the admin UI. The Inserting event refuses new items when
    ''' neither display option is on.
    ''' </summary>
    Private WithEvents msgCallback As New ArrayListSlim(Of ChatMessage)
    ''' <summary>
    ''' User changes: True for a connected or updated session, False for a removed one, each paired
    ''' with the session object.
    ''' </summary>
    Private userCallback As New ArrayListSlim(Of Item(Of Boolean, UserChatSession))
    ''' <summary>
    ''' Outgoing messages waiting for any incoming message with the same MessageID, keyed by that
    ''' ID. Filled in SendMessageInternal, cleared in HandleTrackingMessages and aged out in
    ''' tmrTrackMessages_Elapsed.
    ''' </summary>
    Private trackedMessages As New MapArrayListSlim(Of Guid, ChatMessage)
    ''' <summary>
    ''' The server's own identity, copied as sender into every server-generated message. Its
    ''' ChatVersion of 2.0 is what the version 2 checks in SendMessage and SendMessageInternal
    ''' compare against for server messages.
    ''' </summary>
    Private serverChatSession As New UserChatSession
    ''' <summary>
    ''' System.Timers.Timer raises Elapsed on pool threads, so ticks can overlap. Each handler
    ''' guards itself with its own lock object declared below.
    ''' </summary>
    Private WithEvents tmrPingPong As Timers.Timer
    Private WithEvents tmrCallback As Timers.Timer
    Private WithEvents tmrTrackMessages As Timers.Timer
    Private running As Boolean = False
    ''' <summary>
    ''' Database log header for chat log lines. It stays -1 until StartListen creates a header or a
    ''' failed Start creates a failure header.
    ''' </summary>
    Private headerSys As Integer = -1
    ''' <summary>
    ''' Separate log header for TAPI events, created by Start when TAPI registration runs.
    ''' </summary>
    Private TAPIheaderSys As Integer = -1
    Private enc As New EBLP.ChatEncryption
    Private tmrPingPongLockObj As New Object
    Private tmrCallbackLockObj As New Object
    Private tmrTrackMessagesLockObj As New Object
    ''' <summary>
    ''' Telephony object that Start creates only when TAPI is enabled, and that Stop shuts down and
    ''' releases.
    ''' </summary>
    Private tapiObj As GlobalTAPI.TAPI
#End Region

    ''' <summary>
    ''' Sets up timers and locking but starts nothing: every timer stays disabled until IsRunning is
    ''' set to True. Ping and callback intervals come from settings and are used as milliseconds,
    ''' while message tracking is checked every 5000 ms.
    ''' </summary>
    Public Sub New(ByVal ServiceData As EvtaRioServerService)
        Dim asm As Assembly = Assembly.GetEntryAssembly
        _ServiceData = ServiceData
        tmrPingPong = New Timers.Timer(CDbl(ServiceData.EBDataAccess.EvtaRioSettings.ChatPingPongInterval))
        tmrCallback = New Timers.Timer(CDbl(ServiceData.EBDataAccess.EvtaRioSettings.ChatCallbackInterval))
        tmrTrackMessages = New Timers.Timer(5000)
        ' Each shared list gets its own locking with a 30000 ms wait, because socket events, the
        ' three timers and WCF calls all touch these lists from different threads.
        clients.LockEnabled = True
        clients.MillisecondsTimeout = 30000
        infoCallback.LockEnabled = True
        infoCallback.MillisecondsTimeout = 30000
        statusCallback.LockEnabled = True
        statusCallback.MillisecondsTimeout = 30000
        msgCallback.LockEnabled = True
        msgCallback.MillisecondsTimeout = 30000
        userCallback.LockEnabled = True
        userCallback.MillisecondsTimeout = 30000
        trackedMessages.LockEnabled = True
        trackedMessages.MillisecondsTimeout = 30000
        serverChatSession.UserName = "ServerAdmin"
        serverChatSession.FullName = "ServerAdmin"
        serverChatSession.ChatVersion = New Version("2.0")
        serverChatSession.AppName = "EvtaRio Server Service"
        serverChatSession.AppVersion = asm.GetName().Version
        serverChatSession.DateConnected = DateTime.Now
        tmrPingPong.Enabled = False
        tmrCallback.Enabled = False
        tmrTrackMessages.Enabled = False

        ' All four chat and TAPI setting events lead to the same handler, so any change to these
        ' settings restarts the service with the new values.
        AddHandler ServiceData.EBDataAccess.EvtaRioSettings.ChatEnabledChanged, AddressOf EvtaRioSettings_ChatEnabledChanged
        AddHandler ServiceData.EBDataAccess.EvtaRioSettings.ChatSettingsChanged, AddressOf EvtaRioSettings_ChatEnabledChanged
        AddHandler ServiceData.EBDataAccess.EvtaRioSettings.TAPIEnabledChanged, AddressOf EvtaRioSettings_ChatEnabledChanged
        AddHandler ServiceData.EBDataAccess.EvtaRioSettings.TAPISettingsChanged, AddressOf EvtaRioSettings_ChatEnabledChanged

        AddHandler ServiceData.ServiceInfo.RestartChatRequired, AddressOf ServiceInfo_RestartChatRequired
        AddHandler DACommonSettings.CacheClreared, AddressOf DACommonSettings_CacheClreared
    End Sub

    ''' <summary>
    ''' Only the callback timer interval is refreshed from settings when the cache is cleared. The
    ''' comparison avoids reassigning an interval that has not changed.
    ''' </summary>
    Private Sub DACommonSettings_CacheClreared(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If tmrCallback.Interval <> ServiceData.EBDataAccess.EvtaRioSettings.ChatCallbackInterval Then
                tmrCallback.Interval = CDbl(ServiceData.EBDataAccess.EvtaRioSettings.ChatCallbackInterval)
            End If
        Catch ex As Exception
            ReportError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A restart request from the service host goes through the same cache-clearing refresh as the
    ''' WCF RefreshChatSettings call.
    ''' </summary>
    Private Sub ServiceInfo_RestartChatRequired(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            RefreshChatSettings()
        Catch ex As Exception
            DALogReport.WriteLine(ex)
            ServiceData.DataAccess.ReportAnomaly(ex, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Restart logic: a running service is always stopped first, then started again only when chat
    ''' or TAPI is enabled. Disabling both therefore leaves the service stopped.
    ''' </summary>
    Private Sub EvtaRioSettings_ChatEnabledChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If IsRunning Then
                [Stop]()
            End If
            If ServiceData.EBDataAccess.EvtaRioSettings.ChatEnabled OrElse ServiceData.EBDataAccess.EvtaRioSettings.TAPIEnabled Then
                Start()
            End If
        Catch ex As Exception
            ReportError(ex)
        End Try
    End Sub

    Public ReadOnly Property ServiceData As EvtaRioServerService
        Get
            Return _ServiceData
        End Get
    End Property

    ''' <summary>
    ''' Serializes the message with Generate and sends it on one socket, logging unless logMsg is
    ''' False, which pings pass. A send that throws is logged as a failure and reported, not
    ''' rethrown, so callers looping over many sockets go on to the next one.
    ''' </summary>
    Protected Sub SendMessageInternal(ByVal socket As Winsock, ByVal message As ChatMessage, Optional ByVal logMsg As Boolean = True)
        Try
            If socket Is Nothing OrElse message Is Nothing Then Exit Sub
            Dim str As String = message.Generate()
            If logMsg Then DALogReport.WriteLine("[Send Chat Message]: " & str, False)
            socket.LegacySupport = True
            socket.Send(str)
            ' Tracking covers server broadcasts and TAPI messages only, and then only from
            ' protocol version 2 with a non-empty ID and acknowledgement on. The 'Connection
            ' Accepted' reply is Server with action Accepted, so it is sent but never tracked; a
            ' BroadcastMessage message (Server, Broadcasting, ack on, new ID) is tracked.
            If (message.ChatMessageType = ChatMessageType.Server AndAlso message.ChatMessageAction = ChatMessageAction.Broadcasting) OrElse message.ChatMessageType = ChatMessageType.TAPI Then
                If message.ChatVersion.Major >= 2 AndAlso message.MessageID <> Guid.Empty AndAlso message.IsAckEnabled AndAlso Not message.ChatMessageType = ChatMessageType.Pong AndAlso Not message.ChatMessageType = ChatMessageType.Ping AndAlso Not message.ChatMessageType = ChatMessageType.None Then
                    trackedMessages.BinaryAdd(New MapItem(Of Guid, ChatMessage)(message.MessageID, message))
                End If
            End If
            If logMsg Then InsertLogLine(headerSys, String.Format("User '{0}' Sent message", message.FromFullName), LogLineType.Report, LogStatusType.Successfull, message.Message, str, message.FromContactSys)
        Catch ex As Exception
            If logMsg Then InsertLogLine(headerSys, String.Format("User '{0}' Sent message", message.FromFullName), LogLineType.Report, LogStatusType.Failure, ex, message.Message, message.FromContactSys)
            ReportError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Besides storing the flag, the setter switches the ping and callback timers. On stop, the
    ''' tracking timer keeps running while messages are still tracked, so pending ones can still
    ''' expire and be reported; on start it is always enabled. The registered callback is told of
    ''' every change.
    ''' </summary>
    Public Property IsRunning As Boolean
        Get
            Return running
        End Get
        Protected Set(value As Boolean)
            running = value
            tmrPingPong.Enabled = value
            tmrCallback.Enabled = value
            If Not value Then
                If trackedMessages.Count = 0 Then tmrTrackMessages.Enabled = False
            Else
                tmrTrackMessages.Enabled = True
            End If

            Try
                If Callback Is Nothing Then Exit Property
                Callback.IsRunningChanged(value)
            Catch ex As Exception
                ReportError(ex)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Handles text from one client socket. Empty reads and sockets no longer in clients are
    ''' ignored. Otherwise the session repairs a possibly truncated read, ChatMessage.Extract splits
    ''' it into messages, and each message is dispatched by type. A parse failure logs the raw text
    ''' and drops the whole read.
    ''' </summary>
    Private Sub clients_DataArrival(ByVal sender As Object, ByVal e As WinsockDataArrivalEventArgs)
        Try
            Dim newMsg As ChatMessage
            Dim msgList As New ArrayList(Of ChatMessage)
            Dim value As MapItem(Of UserChatSession, Winsock) = Nothing
            Dim socket As Winsock = TryCast(sender, Winsock)
            If socket Is Nothing Then Exit Sub
            Dim data As String = socket.Get(Of String)()
            If String.IsNullOrEmpty(data) Then Exit Sub
            ' Lookup is by socket. A socket whose entry has already been removed only has its raw
            ' text logged.
            value = clients.Item(socket)
            If value Is Nothing Then
                ReportError("[RAW MESSAGE RECEIVED]: " + data)
                Exit Sub
            End If
            Try
                data = value.Key.AdjustTruncatedReceivedData(data)
                msgList = ChatMessage.Extract(data)
            Catch ex As Exception
                ReportError("[RAW MESSAGE RECEIVED]: " + data)
                ReportError(ex)
                Exit Sub
            End Try

            For Each msg As ChatMessage In msgList
                ' A Pong only refreshes the liveness time that tmrPingPong checks.
                If msg.ChatMessageType = ChatMessageType.Pong Then
                    value.Key.ReceivedPongDate = DateTime.Now
                ElseIf msg.ChatMessageType = ChatMessageType.Message Then
                    value.Key.LastChatMessageDate = DateTime.Now
                    value.Key.ReceivedPongDate = DateTime.Now
                    If ServiceData.EBDataAccess.EvtaRioSettings.ChatEnabled Then
                        msgCallback.Add(msg)
                        If value.Key.ContactSys > 0 Then
                            SendMessage(msg)
                        ElseIf socket.State <> WinsockStates.Closed AndAlso socket.State <> WinsockStates.Closing Then
                            socket.Close()
                        End If
                        userCallback.Add(New Item(Of Boolean, UserChatSession)(True, value.Key))
                    Else
                        ' With chat disabled the message is neither relayed nor queued, only
                        ' logged as a warning in the file and the database.
                        data = String.Format("Server ignored a message from user '{0}', because the chat is disabled", msg.FromFullName)
                        DALogReport.WriteLine("[Warning]: " + data, False)
                        InsertLogLine(headerSys, data, LogLineType.Warning, LogStatusType.Warning, msg.Message, Nothing, msg.FromContactSys)
                    End If
                ElseIf msg.ChatMessageType = ChatMessageType.MetaData Then
                    ' Typing and delivery notices are relayed only from identified sessions. Other
                    ' MetaData actions are just queued for display.
                    value.Key.ReceivedPongDate = DateTime.Now
                    If ServiceData.EBDataAccess.EvtaRioSettings.ChatEnabled Then
                        msgCallback.Add(msg)
                        If value.Key.ContactSys > 0 Then
                            If msg.ChatMessageAction = ChatMessageAction.NotWriting _
                            OrElse msg.ChatMessageAction = ChatMessageAction.Writing _
                            OrElse msg.ChatMessageAction = ChatMessageAction.Delivered Then
                                SendMessage(msg)
                            End If
                        End If
                    End If
                ElseIf msg.ChatMessageType = ChatMessageType.ConnectionRequest Then
                    ' A connection request identifies the session. Port, encryption, framing,
                    ' contact data, extension and protocol version are copied from the message
                    ' into the session before anything else looks at it.
                    value.Key.ReceivedPongDate = DateTime.Now
                    Try
                        value.Key.Port = e.SourcePort
                    Catch ex As Exception
                        ReportError(ex)
                    End Try
                    value.Key.IsEncrypted = msg.IsEncrypted
                    value.Key.HasHeaderAndFooter = msg.HasHeaderAndFooter
                    CopyInfo(msg, value.Key)
                    value.Key.Ext = msg.Ext
                    value.Key.ChatVersion = msg.ChatVersion
                    ' User name "0" is refused. The entry is removed at once if its socket is
                    ' already closing; otherwise the socket is closed and the state-change or
                    ' disconnect handlers remove it. Continue For also skips
                    ' HandleTrackingMessages for this message.
                    If value.Key.UserName = "0" Then
                        If value.Value.State = WinsockStates.Closed OrElse value.Value.State = WinsockStates.Closing Then
                            clients.Remove(value)
                        Else
                            value.Value.Close()
                        End If
                        Continue For
                    End If
                    InsertLogLine(headerSys, String.Format("Message Received from user '{0}'", msg.FromFullName), LogLineType.Report, LogStatusType.Successfull, msg.Message, msg.RawMessage, msg.FromContactSys)
                    ' CopyInfo has already set this session's user name, so the count includes it.
                    ' The contact is marked online in the database only when this is the user's
                    ' sole session; with a second session present the count is 2 and the status is
                    ' left as is.
                    If ServiceData.EBDataAccess.EvtaRioSettings.ChatEnabled AndAlso value.Key.ContactSys > 0 AndAlso FindClientsChatSessionInfoByUserName(value.Key.UserName).Count = 1 Then
                        ServiceData.EBDataAccess.UpdateChatStatus(value.Key.ContactSys, True)
                    End If
                    data = String.Format("User '{0}' logged on", value.Key.UserName)
                    InsertLogLine(headerSys, data, LogLineType.UserLoggedIn, LogStatusType.Successfull, String.Empty, Nothing, value.Key.ContactSys)
                    msgCallback.Add(msg)
                    statusCallback.Add(New Item(Of String, Integer)(String.Format("{0} @ {1}", data, DateTime.Now.ToString), Color.Black.ToArgb))
                    ' Replies with an acknowledged 'Connection Accepted' server message addressed
                    ' back to the requesting user, stamped with the server's identity, version and
                    ' application data.
                    newMsg = New ChatMessage
                    CopyInfo(serverChatSession, newMsg)
                    newMsg.IsEncrypted = value.Key.IsEncrypted
                    newMsg.HasHeaderAndFooter = value.Key.HasHeaderAndFooter
                    newMsg.ChatMessageType = ChatMessageType.Server
                    newMsg.FromUserName = ChatMessageType.Server.ToString
                    newMsg.FromFullName = msg.FromUserName
                    newMsg.Message = "Connection Accepted."
                    newMsg.ContentType = ContectType.Text
                    newMsg.ChatMessageAction = ChatMessageAction.Accepted
                    newMsg.ToUserName.Add(msg.FromUserName)
                    newMsg.MessageID = Guid.NewGuid
                    newMsg.IsAckEnabled = True
                    newMsg.ChatVersion = serverChatSession.ChatVersion
                    newMsg.ApplicationName = serverChatSession.AppName
                    newMsg.ApplicationVersion = serverChatSession.AppVersion
                    newMsg.TimeStamp = DateTime.Now
                    SendMessage(newMsg)
                    userCallback.Add(New Item(Of Boolean, UserChatSession)(True, value.Key))
                ElseIf msg.ChatMessageType = ChatMessageType.ConnectionRequestInfo Then
                    ' Refreshes the session's identity and application data. If the client asked
                    ' for acknowledgement, a non-acked Delivered reply with the same MessageID is
                    ' sent back.
                    value.Key.ReceivedPongDate = DateTime.Now
                    value.Key.IsEncrypted = msg.IsEncrypted
                    value.Key.HasHeaderAndFooter = msg.HasHeaderAndFooter
                    CopyInfo(msg, value.Key)
                    value.Key.Ext = msg.Ext
                    value.Key.ChatVersion = msg.ChatVersion
                    value.Key.AppName = msg.ApplicationName
                    value.Key.AppVersion = msg.ApplicationVersion
                    If msg.IsAckEnabled Then
                        newMsg = New ChatMessage
                        CopyInfo(serverChatSession, newMsg)
                        newMsg.IsEncrypted = value.Key.IsEncrypted
                        newMsg.HasHeaderAndFooter = value.Key.HasHeaderAndFooter
                        newMsg.ChatMessageType = ChatMessageType.Server
                        newMsg.FromUserName = ChatMessageType.Server.ToString
                        newMsg.FromFullName = msg.FromUserName
                        newMsg.ChatMessageAction = ChatMessageAction.Delivered
                        newMsg.ToUserName.Add(msg.FromUserName)
                        newMsg.MessageID = msg.MessageID
                        newMsg.IsAckEnabled = False
                        newMsg.ChatVersion = serverChatSession.ChatVersion
                        newMsg.TimeStamp = DateTime.Now
                        SendMessage(newMsg)
                    End If
                    userCallback.Add(New Item(Of Boolean, UserChatSession)(True, value.Key))
                ElseIf msg.ChatMessageType = ChatMessageType.Ping Then
                    ' Answers a Ping on the same socket with a Pong that carries the ping's
                    ' MessageID and version. It goes straight to the socket, not through
                    ' SendMessage, so no recipient lookup happens.
                    newMsg = New ChatMessage
                    CopyInfo(serverChatSession, newMsg)
                    newMsg.ChatMessageType = ChatMessageType.Pong
                    newMsg.ToUserName.Add(serverChatSession.UserName)
                    newMsg.MessageID = msg.MessageID
                    newMsg.IsAckEnabled = False
                    newMsg.TimeStamp = DateTime.Now
                    newMsg.ChatVersion = msg.ChatVersion
                    SendMessageInternal(socket, newMsg)
                End If
                ' Runs for every extracted message, including Ping and Pong, which
                ' HandleTrackingMessages filters out itself.
                HandleTrackingMessages(msg)
            Next

        Catch ex As Exception
            ReportError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Completion handler for an online-status update. e.Data carries the client entry, and e.Tag
    ''' carries the exception or Nothing on success. Success writes a logon line; failure logs the
    ''' exception text and closes the client's socket if it is still open.
    ''' </summary>
    Private Sub OnUpdateChatStatusOnline(ByVal sender As Object, ByVal e As EventArgs(Of Object, Exception))
        Try
            Dim userInfo As MapItem(Of UserChatSession, Winsock) = Nothing
            userInfo = TryCast(e.Data, MapItem(Of UserChatSession, Winsock))
            If userInfo Is Nothing Then Exit Sub
            Dim str As String = Nothing
            If e.Tag Is Nothing Then
                str = String.Format("User '{0}' logged on", userInfo.Key.UserName)
                InsertLogLine(headerSys, str, LogLineType.UserLoggedIn, LogStatusType.Successfull, String.Empty, Nothing, userInfo.Key.ContactSys)
            Else
                str = String.Format("User '{0}' failed to log on", userInfo.Key.UserName)
                InsertLogLine(headerSys, str, LogLineType.UserLoggedIn, LogStatusType.Failure, AdvMessageBox.PrintExceptionRec(e.Tag), Nothing, userInfo.Key.ContactSys)
                If userInfo.Value IsNot Nothing AndAlso userInfo.Value.State <> WinsockStates.Closed AndAlso userInfo.Value.State <> WinsockStates.Closing Then
                    userInfo.Value.Close()
                End If
            End If
        Catch ex As Exception
            DALogReport.WriteLine(ex)
            ServiceData.DataAccess.ReportAnomaly(ex, 0)
        End Try
    End Sub

    ''' <summary>
    ''' A disconnected socket's entry is dropped from clients; the Removed handler then does the
    ''' logoff work.
    ''' </summary>
    Private Sub clients_Disconnected(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim socket As Winsock = TryCast(sender, Winsock)
            If socket Is Nothing Then Exit Sub
            Dim value As MapItem(Of UserChatSession, Winsock) = Nothing
            value = clients.Item(socket)
            If value Is Nothing Then Exit Sub
            clients.Remove(value)
        Catch ex As Exception
            ReportError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Errors with an inner exception are logged first. An event with code Success on a still
    ''' connected socket is ignored; any other error closes the socket if needed and removes its
    ''' entry.
    ''' </summary>
    Private Sub clients_ErrorReceived(ByVal sender As Object, ByVal e As WinsockErrorReceivedEventArgs)
        Try
            Dim socket As Winsock = TryCast(sender, Winsock)
            Dim value As MapItem(Of UserChatSession, Winsock) = Nothing
            If Not e.InnerException Is Nothing Then ReportError(e.PrintExceptionRec)
            If socket Is Nothing Then Exit Sub
            If socket.State = WinsockStates.Connected AndAlso e.ErrorCode = Net.Sockets.SocketError.Success Then Exit Sub
            value = clients.Item(socket)
            If value Is Nothing Then Exit Sub
            If value.Value.State <> WinsockStates.Closed AndAlso value.Value.State <> WinsockStates.Closing Then
                value.Value.Close()
            End If
            clients.Remove(value)
        Catch ex As Exception
            ReportError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the entry once its socket reaches Closed. Closing a socket elsewhere in this class
    ''' relies on this handler or clients_Disconnected to do the removal.
    ''' </summary>
    Private Sub clients_StateChanged(ByVal sender As Object, ByVal e As WinsockStateChangedEventArgs)
        Try
            Dim socket As Winsock = TryCast(sender, Winsock)
            Dim value As MapItem(Of UserChatSession, Winsock) = Nothing
            If socket Is Nothing Then Exit Sub
            value = clients.Item(socket)
            If value Is Nothing Then Exit Sub
            If value.Value.State = WinsockStates.Closed Then
                clients.Remove(value)
            End If
        Catch ex As Exception
            ReportError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Send results without an exception are ignored. A failed send is logged, and the client is
    ''' dropped unless its socket is still connected and, when the error is a SocketException, its
    ''' code is Success.
    ''' </summary>
    Private Sub clients_SendMessageResult(ByVal sender As Object, ByVal e As EventArgs(Of Object, Exception))
        Try
            If e.Tag Is Nothing Then Exit Sub
            Dim value As MapItem(Of UserChatSession, Winsock) = Nothing
            ReportError(String.Format("[Clients SendMessageResult]: message='{0}'{1}{2}", e.Data, Environment.NewLine, AdvMessageBox.PrintExceptionRec(e.Tag)))
            Dim socketException As Net.Sockets.SocketException = TryCast(e.Tag, Net.Sockets.SocketException)
            Dim socket As Winsock = TryCast(sender, Winsock)
            If socket Is Nothing Then Exit Sub
            If socketException IsNot Nothing Then
                If socket.State = WinsockStates.Connected AndAlso socketException.SocketErrorCode = Net.Sockets.SocketError.Success Then Exit Sub
            Else
                If socket.State = WinsockStates.Connected Then Exit Sub
            End If
            value = clients.Item(socket)
            If value Is Nothing Then Exit Sub
            If value.Value.State <> WinsockStates.Closed AndAlso value.Value.State <> WinsockStates.Closing Then
                value.Value.Close()
            End If
            clients.Remove(value)
        Catch ex As Exception
            ReportError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Counts entries with ContactSys above zero, so a user logged on from two sockets counts twice
    ''' and unidentified connections do not count.
    ''' </summary>
    Private ReadOnly Property ActiveUserCount As Integer
        Get
            Dim count As Integer = 0
            If clients.Count > 0 Then
                For Each elem As MapItem(Of UserChatSession, Winsock) In clients
                    If elem.Key.ContactSys > 0 Then count += 1
                Next
            End If
            Return count
        End Get
    End Property

    ''' <summary>
    ''' Creates a session with a fresh SocketID for each incoming connection. The entry is added
    ''' before Accept, so the Inserted handler has already wired the socket events. Both liveness
    ''' dates start at now, giving the client a full interval before its first ping and the full
    ''' pong timeout before it is closed.
    ''' </summary>
    Private Sub serverListener_ConnectionRequest(ByVal sender As Object, ByVal e As WinsockConnectionRequestEventArgs) Handles serverListener.ConnectionRequest
        Try
            Dim elem As New MapItem(Of UserChatSession, Winsock)(New UserChatSession, New Winsock)
            elem.Key.SocketID = Guid.NewGuid
            elem.Value.LegacySupport = True
            clients.BinaryAdd(elem)
            elem.Value.Accept(e.Client)
            With elem.Key
                .DateConnected = DateTime.Now
                .LastChatMessageDate = Nothing
                .ReceivedPongDate = DateTime.Now
                .SentPingDate = DateTime.Now
            End With
            Try
                With elem.Key
                    .IP = e.ClientIP
                    .Port = elem.Value.RemotePort
                    .HostName = elem.Value.RemoteHost
                End With
            Catch ex1 As ObjectDisposedException
                clients.Remove(elem.Key)
                If elem.Value.State <> WinsockStates.Closing AndAlso elem.Value.State <> WinsockStates.Closed Then
                    elem.Value.Close()
                End If
            Catch ex As Exception
                ReportError(ex)
            End Try
        Catch ex As Exception
            ReportError(ex)
        End Try
    End Sub

    Private Sub serverListener_Disconnected(ByVal sender As Object, ByVal e As System.EventArgs) Handles serverListener.Disconnected
        Try

        Catch ex As Exception
            ReportError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Listener errors other than Success are shown in red and logged. A connection reset stops
    ''' there. Any other error restarts listening in place, keeping connected clients; only if that
    ''' restart throws is the whole service stopped and, if it had been running, started again.
    ''' </summary>
    Private Sub serverListener_ErrorReceived(ByVal sender As Object, ByVal e As WinsockErrorReceivedEventArgs) Handles serverListener.ErrorReceived
        Try
            If Not e.InnerException Is Nothing Then ReportError(e.PrintExceptionRec)
            If e.ErrorCode = Net.Sockets.SocketError.Success Then Exit Sub
            statusCallback.Add(New Item(Of String, Integer)(String.Format("{0}: {1} @ {2}", e.ErrorCode, e.Message, DateTime.Now), Color.Red.ToArgb))
            InsertLogLine(headerSys, "Chat Service", LogLineType.ProgramError, LogStatusType.Failure, String.Format("{0}: '{1}'", e.ErrorCode, e.Message), e.PrintExceptionRec)
            Try
                If e.ErrorCode = Net.Sockets.SocketError.ConnectionReset Then Exit Sub
                StartListen()
                Exit Sub
            Catch ex As Exception
                ReportError(ex)
            End Try
            Dim wasRunning As Boolean = IsRunning : [Stop]()
            If wasRunning Then Start()
        Catch ex As Exception
            ReportError(ex)
        End Try
    End Sub

    Private Sub serverListener_SendMessageResult(ByVal sender As Object, ByVal e As EventArgs(Of Object, Exception)) Handles serverListener.SendMessageResult
        Try
            If e.Tag Is Nothing Then Exit Sub
            ReportError(String.Format("[Server SendMessageResult]: message='{0}'{1}{2}", e.Data, Environment.NewLine, AdvMessageBox.PrintExceptionRec(e.Tag)))
        Catch ex As Exception
            ReportError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the listener state to the callback: Closed reports not running, and any other state
    ''' reports running.
    ''' </summary>
    Private Sub serverListener_StateChanged(ByVal sender As Object, ByVal e As WinsockStateChangedEventArgs) Handles serverListener.StateChanged
        Try
            If serverListener IsNot Nothing Then
                If serverListener.State = WinsockStates.Closed Then
                    If Callback IsNot Nothing Then Callback.IsRunningChanged(False)
                Else
                    If Callback IsNot Nothing Then Callback.IsRunningChanged(True)
                End If
            End If
        Catch ex As Exception
            ReportError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Ping-pong check over all clients with interval F. A client silent for at least 2.5·F ms is
    ''' closed; one silent for at least F ms and not pinged for F ms gets a Ping. With F = 30000, a
    ''' client silent for 40 s is pinged and at 75 s its socket is closed. Message, MetaData and
    ''' connection requests also reset the silence.
    ''' </summary>
    Private Sub tmrPingPong_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles tmrPingPong.Elapsed
        Dim totalNoPongDelay As TimeSpan
        Dim totalNoPingDelay As TimeSpan
        Dim pongTimeoutInaterval As Double
        Dim frequency As Double
        Dim newMsg As ChatMessage
        Try
            ' Waits up to 10 s for a previous tick to finish, and otherwise skips this one.
            If Not Monitor.TryEnter(tmrPingPongLockObj, 10000) Then Exit Sub
            Try
                ' One Ping object is reused for every client; only its version and acknowledgement
                ' flag are set per client before sending.
                newMsg = ChatMessage.Create(ChatMessageType.Ping)
                CopyInfo(serverChatSession, newMsg)
                frequency = CDbl(ServiceData.EBDataAccess.EvtaRioSettings.ChatPingPongInterval)
                pongTimeoutInaterval = (CDbl(ServiceData.EBDataAccess.EvtaRioSettings.ChatPingPongInterval) * 2.5)
                For Each elem As MapItem(Of UserChatSession, Winsock) In clients
                    totalNoPongDelay = DateTime.Now.Subtract(elem.Key.ReceivedPongDate)
                    totalNoPingDelay = DateTime.Now.Subtract(elem.Key.SentPingDate)
                    If totalNoPongDelay.TotalMilliseconds >= pongTimeoutInaterval Then
                        If elem.Value.State <> WinsockStates.Closed AndAlso elem.Value.State <> WinsockStates.Closing Then
                            elem.Value.Close()
                        End If
                    ElseIf totalNoPongDelay.TotalMilliseconds >= frequency AndAlso totalNoPingDelay.TotalMilliseconds >= frequency Then
                        'If no messages were sent to the server for sometime: then send a Ping 
                        elem.Key.SentPingDate = DateTime.Now
                        newMsg.ChatVersion = elem.Key.ChatVersion
                        newMsg.IsAckEnabled = True
                        SendMessageInternal(elem.Value, newMsg, False)
                    End If
                Next
                GC.Collect()
            Finally
                Monitor.Exit(tmrPingPongLockObj)
            End Try
        Catch ex As Exception
            ReportError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Flushes the four UI queues to the callback in the order info, status, messages, users, each
    ''' as one call of at most N = ChatMaxUsersPerTransaction items. Info and user items beyond N
    ''' stay queued. Status and message queues are first cut to their newest N: with N = 10 and 25
    ''' status lines, the 15 oldest are discarded and 10 are sent.
    ''' </summary>
    Private Sub tmrCallback_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles tmrCallback.Elapsed
        Try
            ' TryEnter without a timeout returns at once, so a tick that overlaps a running flush
            ' is skipped rather than queued.
            If Not Monitor.TryEnter(tmrCallbackLockObj) Then Exit Sub
            Dim infoList As New List(Of String)
            Dim userNameList As List(Of Boolean)
            Dim msgList As List(Of ChatMessage)
            Dim msgRawList As List(Of String)
            Dim statusIndex As List(Of Integer)
            Dim statusList As New List(Of String)
            statusIndex = New List(Of Integer)
            msgList = New List(Of ChatMessage)
            msgRawList = New List(Of String)
            Dim toUserNameList As New List(Of String)
            userNameList = New List(Of Boolean)
            Dim userList As New List(Of UserChatSession)
            Try
                If infoCallback.Count > 0 Then
                    While infoCallback.Count > 0
                        infoList.Add(infoCallback.Dequeue())
                        If infoList.Count >= ServiceData.EBDataAccess.EvtaRioSettings.ChatMaxUsersPerTransaction Then Exit While
                    End While
                    Try
                        ' Each callback call has its own handler, so one failing call is logged
                        ' without stopping the other queues from being flushed.
                        If Callback IsNot Nothing AndAlso infoList.Count > 0 Then Callback.InfoMessage(infoList)
                    Catch ex As Exception
                        DALogReport.WriteLine(ex)
                        ServiceData.DataAccess.ReportAnomaly(ex, 0)
                    End Try
                End If

                If statusCallback.Count > 0 Then
                    If ServiceData.EBDataAccess.EvtaRioSettings.DisplayStatusMessages Then
                        While statusCallback.Count > ServiceData.EBDataAccess.EvtaRioSettings.ChatMaxUsersPerTransaction
                            statusCallback.Dequeue()
                        End While
                        While statusCallback.Count > 0
                            Dim item As Item(Of String, Integer) = statusCallback.Dequeue()
                            statusList.Add(item.Value)
                            statusIndex.Add(item.Tag)
                            If statusList.Count >= ServiceData.EBDataAccess.EvtaRioSettings.ChatMaxUsersPerTransaction Then Exit While
                        End While
                    Else
                        ' With status display off the queue is emptied without sending. This drops
                        ' items queued before the setting changed, since the Inserting handler
                        ' refuses new ones.
                        statusCallback.Clear()
                    End If
                    Try
                        If Callback IsNot Nothing AndAlso statusList.Count > 0 Then Callback.StatusAdded(statusList, statusIndex)
                    Catch ex As Exception
                        DALogReport.WriteLine(ex)
                        ServiceData.DataAccess.ReportAnomaly(ex, 0)
                    End Try
                End If

                If msgCallback.Count > 0 Then
                    If ServiceData.EBDataAccess.EvtaRioSettings.DisplayChatMessages OrElse ServiceData.EBDataAccess.EvtaRioSettings.DisplayChatRawMessages Then
                        While msgCallback.Count > ServiceData.EBDataAccess.EvtaRioSettings.ChatMaxUsersPerTransaction
                            msgCallback.Dequeue()
                        End While
                        While msgCallback.Count > 0
                            Dim mgs As ChatMessage = msgCallback.Dequeue()
                            msgList.Add(mgs)
                            ' Server-built messages have no received raw text, so Generate
                            ' supplies it for the raw view.
                            msgRawList.Add(If(String.IsNullOrEmpty(mgs.RawMessage), mgs.Generate, mgs.RawMessage))
                            toUserNameList.Add(mgs.ToUserNameStr)
                            If msgList.Count >= ServiceData.EBDataAccess.EvtaRioSettings.ChatMaxUsersPerTransaction Then Exit While
                        End While
                    Else
                        ' With both message display options off, pending messages are discarded
                        ' rather than sent.
                        msgCallback.Clear()
                    End If
                    Try
                        If Callback IsNot Nothing AndAlso msgList.Count > 0 Then Callback.MessageSent(msgList, msgRawList, toUserNameList)
                    Catch ex As Exception
                        DALogReport.WriteLine(ex)
                        ServiceData.DataAccess.ReportAnomaly(ex, 0)
                    End Try
                End If

                If userCallback.Count > 0 Then
                    While userCallback.Count > 0
                        Dim item As Item(Of Boolean, UserChatSession) = userCallback.Dequeue
                        userNameList.Add(item.Value)
                        userList.Add(item.Tag)
                        If userNameList.Count >= ServiceData.EBDataAccess.EvtaRioSettings.ChatMaxUsersPerTransaction Then Exit While
                    End While
                    Try
                        If Callback IsNot Nothing AndAlso userNameList.Count > 0 Then Callback.UserChanged(userNameList, userList)
                    Catch ex As Exception
                        DALogReport.WriteLine(ex)
                        ServiceData.DataAccess.ReportAnomaly(ex, 0)
                    End Try
                End If

            Catch ex As Exception
                DALogReport.WriteLine(ex)
                ServiceData.DataAccess.ReportAnomaly(ex, 0)
            Finally
                Monitor.Exit(tmrCallbackLockObj)
            End Try
        Catch ex As Exception
            ReportError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Every 5 s, moves tracked messages whose TimeStamp is more than 10 s old into expiredMsg and
    ''' reports them after releasing the lock. An unanswered message is therefore reported roughly
    ''' 10 to 15 s after it was stamped. It waits only 10 ms for an overlapping tick.
    ''' </summary>
    Private Sub tmrTrackMessages_Elapsed(ByVal sender As Object, ByVal e As Timers.ElapsedEventArgs) Handles tmrTrackMessages.Elapsed
        Try
            If Not Monitor.TryEnter(tmrTrackMessagesLockObj, 10) Then Exit Sub
            Try
                Dim delay As TimeSpan
                Dim expiredMsg As New MapArrayListSlim(Of DateTime, ChatMessage)

                'Check expired messages
                If trackedMessages.ArrayLock.TryEnterWriteLock(30000) Then
                    Try
                        ' Walks backwards so that RemoveAt does not shift entries not yet visited.
                        For i As Integer = trackedMessages.Count - 1 To 0 Step -1
                            delay = DateTime.Now.Subtract(trackedMessages(i).Value.TimeStamp)
                            If delay.TotalSeconds > 10 Then
                                expiredMsg.BinaryAdd(New MapItem(Of DateTime, ChatMessage)(trackedMessages(i).Value.TimeStamp, trackedMessages(i).Value))
                                trackedMessages.RemoveAt(i)
                            End If
                        Next
                    Finally
                        trackedMessages.ArrayLock.ExitWriteLock()
                    End Try
                End If
                If expiredMsg.Count > 0 Then ChatMessagesExpired(expiredMsg)
            Finally
                Monitor.Exit(tmrTrackMessagesLockObj)
            End Try
        Catch ex As Exception
            ReportError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reports each expired message as a warning in the log file and database, and as a dark red
    ''' status line when it has text. Messages with action Accepted are attributed to ServerAdmin
    ''' instead of their FromFullName.
    ''' </summary>
    Private Sub ChatMessagesExpired(ByVal expiredMsg As MapArrayListSlim(Of DateTime, ChatMessage))
        Try
            Dim msg As String
            For Each elem As MapItem(Of DateTime, ChatMessage) In expiredMsg
                msg = String.Format("Timeout to receive confirmation message, message from: {0}, to: {1}", If(elem.Value.ChatMessageAction = ChatMessageAction.Accepted, "ServerAdmin", elem.Value.FromFullName), elem.Value.ToUserNameStr)
                If Not String.IsNullOrEmpty(elem.Value.Message) Then statusCallback.Add(New Item(Of String, Integer)(String.Format("{0} , message: {1} @ {2}", msg, elem.Value.Message, DateTime.Now.ToString), Color.DarkRed.ToArgb))
                DALogReport.WriteLine(String.Format("[Warning]: {0}{1}{2}", msg, Environment.NewLine, elem.Value.Message), False)
                InsertLogLine(headerSys, msg, LogLineType.Warning, LogStatusType.Failure, elem.Value.Message, elem.Value.RawMessage, elem.Value.FromContactSys)
            Next
        Catch ex As Exception
            ReportError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Any incoming message with a non-empty ID, apart from Ping, Pong and None, clears the tracked
    ''' message with that ID, whatever its type or action.
    ''' </summary>
    Private Sub HandleTrackingMessages(ByVal msg As ChatMessage)
        If msg Is Nothing Then Exit Sub
        If msg.MessageID = Guid.Empty OrElse msg.ChatMessageType = ChatMessageType.Pong OrElse msg.ChatMessageType = ChatMessageType.Ping OrElse msg.ChatMessageType = ChatMessageType.None Then Exit Sub
        trackedMessages.Remove(msg.MessageID)
    End Sub

    ''' <summary>
    ''' Copies sender identity from a session into a message. It is used to stamp server-generated
    ''' messages with serverChatSession's identity.
    ''' </summary>
    Private Sub CopyInfo(ByVal src As UserChatSession, ByVal dst As ChatMessage)
        dst.FromContactSys = src.ContactSys
        dst.FromFullName = src.FullName
        dst.SetFromUserName(src.UserName, Nothing)
        dst.OrganizationSys = src.OrganizationSys
        dst.OrganizationName = src.OrganizationName
    End Sub

    ''' <summary>
    ''' The reverse direction: stores the identity a client sends in a message into that client's
    ''' session.
    ''' </summary>
    Private Sub CopyInfo(ByVal src As ChatMessage, ByVal dst As UserChatSession)
        dst.ContactSys = src.FromContactSys
        dst.FullName = src.FromFullName
        dst.UserName = src.FromUserName
        dst.OrganizationSys = src.OrganizationSys
        dst.OrganizationName = src.OrganizationName
    End Sub

    ''' <summary>
    ''' Logs every TAPI address event. With TAPI enabled, it forwards the event to all sessions
    ''' whose Ext matches the event's extension. The first session seen for a ContactSys gets the
    ''' event as is; further sessions of that ContactSys get a copy whose Extension is "-1". With no
    ''' matching session, the event's fields go to the database instead.
    ''' </summary>
    Private Sub tapiObject_AddressStatusChanged(ByVal sender As Object, ByVal e As GlobalTAPI.AddressStatusChangedEventArgs)
        Try
            DALogReport.WriteLine(String.Format("[TAPI Event]: CallID: {0}, Extension: {1}, ChangeType: {2}, IsActive: {3}, IsCaller: {4}, RemotePartyName: {5}", e.CallId, e.Extension, e.ChangeType.ToString, e.IsActive.ToString, e.IsCaller.ToString, e.RemotePartyName), False)
            ServiceData.EBDataAccess.InsertLogLine(TAPIheaderSys, "TAPI Event", LogLineType.Report, LogStatusType.Successfull, "TAPI Event", String.Format("[TAPI Event]: CallID: {0}, Extension: {1}, ChangeType: {2}, IsActive: {3}, IsCaller: {4}, RemotePartyName: {5}", e.CallId, e.Extension, e.ChangeType.ToString, e.IsActive.ToString, e.IsCaller.ToString, e.RemotePartyName), 0, "TAPI Service", LogHeaderType.TAPIEventLog, LogStatusType.Successfull, CStr("TAPI"))
            If ServiceData.EBDataAccess.EvtaRioSettings.TAPIEnabled Then
                Dim value As MapArrayListSlim(Of UserChatSession, Winsock) = Nothing
                Dim contactSyslist As New ArrayList(Of Integer)
                value = FindClientsChatSessionInfoByExt(e.Extension)
                If value.Count > 0 Then
                    For Each elem As MapItem(Of UserChatSession, Winsock) In value
                        If contactSyslist.Contains(elem.Key.ContactSys) Then
                            ' Later sessions of a ContactSys already served: the copied event
                            ' keeps change type, activity, caller flag and remote party but
                            ' carries Extension "-1".
                            Dim newMsg As New ChatMessage
                            Dim TAPIMsg As New GlobalTAPI.AddressStatusChangedEventArgs

                            newMsg.ChatMessageType = ChatMessageType.TAPI
                            newMsg.TimeStamp = DateTime.Now
                            newMsg.ContentType = ContectType.Text

                            CopyInfo(serverChatSession, newMsg)
                            newMsg.Offset = CommonDataAccess.ClientTimeZoneOffsetShared
                            newMsg.TimeStamp = DateTime.Now
                            newMsg.MessageID = Guid.NewGuid
                            newMsg.IsAckEnabled = True
                            newMsg.IsEncrypted = elem.Key.IsEncrypted
                            newMsg.ChatVersion = elem.Key.ChatVersion

                            TAPIMsg.Extension = "-1"
                            TAPIMsg.ChangeType = e.ChangeType
                            TAPIMsg.IsActive = e.IsActive
                            TAPIMsg.IsCaller = e.IsCaller
                            TAPIMsg.RemotePartyName = e.RemotePartyName

                            newMsg.SetTAPIMessages(TAPIMsg)
                            newMsg.ToUserName.Add(elem.Key.UserName)

                            SendMessageInternal(elem.Value, newMsg)
                        Else
                            ' First session of this ContactSys: the contact is recorded, and the
                            ' original event is sent with its real extension.
                            Dim newMsg As ChatMessage
                            newMsg = New ChatMessage
                            newMsg.ChatMessageType = ChatMessageType.TAPI
                            newMsg.TimeStamp = DateTime.Now
                            newMsg.ContentType = ContectType.Text
                            CopyInfo(serverChatSession, newMsg)
                            newMsg.Offset = CommonDataAccess.ClientTimeZoneOffsetShared
                            newMsg.TimeStamp = DateTime.Now

                            contactSyslist.Add(elem.Key.ContactSys)
                            newMsg.MessageID = Guid.NewGuid
                            newMsg.IsAckEnabled = True
                            newMsg.IsEncrypted = elem.Key.IsEncrypted
                            newMsg.ChatVersion = elem.Key.ChatVersion

                            newMsg.SetTAPIMessages(e)
                            newMsg.ToUserName.Add(elem.Key.UserName)

                            SendMessageInternal(elem.Value, newMsg)
                        End If

                    Next
                Else
                    'send message to DB
                    Dim StatusList As New ArrayList(Of Item)
                    ' Name and value pairs are built from the event so the data layer can store
                    ' the call status for an extension nobody is connected on.
                    StatusList.Add(New Item("Extension", e.Extension))
                    StatusList.Add(New Item("ChangeType", e.ChangeType.ToString))
                    StatusList.Add(New Item("IsActive", e.IsActive))
                    StatusList.Add(New Item("IsCaller", e.IsCaller))
                    StatusList.Add(New Item("RemotePartyName", e.RemotePartyName))
                    ServiceData.EBDataAccess.SetStatusForTAPI(StatusList)

                End If
            End If
        Catch ex As Exception
            ReportError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Routes a message to every session of each recipient. The recipient list is sorted and
    ''' de-duplicated first, so a name listed twice is sent once; "0" and "ServerAdmin" are skipped.
    ''' The sender's first session, found by FromUserName, receives any replies, and none are sent
    ''' when the sender has no session.
    ''' </summary>
    Public Sub SendMessage(ByVal msg As ChatMessage)
        If msg Is Nothing Then Exit Sub
        Dim admMsg As ChatMessage
        Dim value As MapItem(Of UserChatSession, Winsock) = Nothing
        Dim msgToAdm As String = String.Empty
        value = FindClientChatSessionInfoByUserName(msg.FromUserName)
        msg.ToUserName.Sort()
        msg.ToUserName.RemoveDuplicate()
        For Each userName As String In msg.ToUserName
            If userName = "0" Then
                'Do nothing
            ElseIf userName = "ServerAdmin" Then
                'Do nothing
            Else
                Dim value1 As MapArrayListSlim(Of UserChatSession, Winsock) = Nothing
                value1 = FindClientsChatSessionInfoByUserName(userName)
                If value1.Count > 0 Then
                    ' The same message object goes to every session, with IsEncrypted and
                    ' ChatVersion rewritten to each session's values just before its send.
                    For Each elem As MapItem(Of UserChatSession, Winsock) In value1
                        msg.IsEncrypted = elem.Key.IsEncrypted
                        msg.ChatVersion = elem.Key.ChatVersion
                        SendMessageInternal(elem.Value, msg)
                        ' When the recipient's session is below version 2 and the sender's is 2 or
                        ' above, the server sends the sender a Delivered MetaData notice itself,
                        ' using the original MessageID and window.
                        If elem.Key.ChatVersion.Major < 2 AndAlso value IsNot Nothing AndAlso value.Key.ChatVersion.Major >= 2 Then
                            admMsg = New ChatMessage
                            CopyInfo(serverChatSession, admMsg)
                            admMsg.TimeStamp = DateTime.Now
                            admMsg.Offset = CommonDataAccess.ClientTimeZoneOffsetShared
                            admMsg.WindowID = msg.WindowID
                            admMsg.ChatMessageType = ChatMessageType.MetaData
                            admMsg.ToUserName.Add(value.Key.UserName)
                            admMsg.IsEncrypted = value.Key.IsEncrypted
                            admMsg.MessageID = msg.MessageID
                            admMsg.IsAckEnabled = False
                            admMsg.ChatMessageAction = ChatMessageAction.Delivered
                            admMsg.ChatVersion = value.Key.ChatVersion
                            SendMessageInternal(value.Value, admMsg)
                        End If
                    Next
                Else
                    ' No session exists for this recipient. The sender gets a RecipientOffline
                    ' notice under the recipient's user name, and the action copied from msg is
                    ' then overwritten. With recipient "user42" and message "hi", the text reads:
                    ' The intended recipient 'user' appears to be offline and did not receive your
                    ' message 'hi'.
                    If value IsNot Nothing Then
                        admMsg = New ChatMessage
                        CopyInfo(serverChatSession, admMsg)
                        admMsg.TimeStamp = DateTime.Now
                        admMsg.Offset = CommonDataAccess.ClientTimeZoneOffsetShared
                        admMsg.FromFullName = "Admin Message"
                        admMsg.FromUserName = userName
                        admMsg.FromContactSys = msg.FromContactSys
                        admMsg.ToUserName.Add(msg.FromUserName)
                        admMsg.IsEncrypted = value.Key.IsEncrypted
                        admMsg.ChatMessageType = msg.ChatMessageType
                        admMsg.ChatMessageAction = msg.ChatMessageAction
                        admMsg.WindowID = msg.WindowID
                        admMsg.MessageID = msg.MessageID
                        admMsg.IsAckEnabled = False
                        admMsg.ChatMessageAction = ChatMessageAction.RecipientOffline
                        admMsg.ChatVersion = value.Key.ChatVersion
                        msgToAdm = CStr(GetUserName(userName))
                        If msgToAdm Is Nothing Then
                            msgToAdm = String.Empty
                        Else
                            msgToAdm = String.Format(" '{0}'", msgToAdm)
                        End If
                        admMsg.Message = String.Format("The intended recipient{0} appears to be offline and did not receive your message{1}.", msgToAdm, If(String.IsNullOrEmpty(msg.Message), String.Empty, String.Format(" '{0}'", msg.Message)))
                        SendMessageInternal(value.Value, admMsg)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Removes trailing digits. "user42" gives "user", "user" comes back whole, and an all-digit
    ''' name such as "0" gives Nothing. Nothing or an empty string is returned unchanged.
    ''' </summary>
    Private Function GetUserName(ByVal usernameSys As String) As Object
        If String.IsNullOrEmpty(usernameSys) Then Return usernameSys
        Dim len As Integer = usernameSys.Length
        While len > 0
            If Not Char.IsNumber(usernameSys, len - 1) Then Exit While
            len -= 1
        End While

        If len > 0 Then
            Return usernameSys.Substring(0, len)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Case-insensitive match on user name. It returns the first entry in clients order, or
    ''' Nothing.
    ''' </summary>
    Private Function FindClientChatSessionInfoByUserName(ByVal userName As String) As MapItem(Of UserChatSession, Winsock)
        For Each item As MapItem(Of UserChatSession, Winsock) In clients
            If String.Compare(item.Key.UserName, userName, True) = 0 Then Return item
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Collects every session of a user, case-insensitively. A user connected twice yields two
    ''' entries, and the result is empty, not Nothing, when there are none.
    ''' </summary>
    Private Function FindClientsChatSessionInfoByUserName(ByVal userName As String) As MapArrayListSlim(Of UserChatSession, Winsock)
        Dim value As New MapArrayListSlim(Of UserChatSession, Winsock)
        For Each elem As MapItem(Of UserChatSession, Winsock) In clients
            If String.Compare(elem.Key.UserName, userName, True) = 0 Then value.Add(elem)
        Next
        Return value
    End Function

    ''' <summary>
    ''' The same search by telephone extension, used to route TAPI events.
    ''' </summary>
    Private Function FindClientsChatSessionInfoByExt(ByVal ext As String) As MapArrayListSlim(Of UserChatSession, Winsock)
        Dim value As New MapArrayListSlim(Of UserChatSession, Winsock)
        For Each elem As MapItem(Of UserChatSession, Winsock) In clients
            If String.Compare(elem.Key.Ext, ext, True) = 0 Then value.Add(elem)
        Next
        Return value
    End Function

    ''' <summary>
    ''' Exceptions go both to the log file and to the anomaly report.
    ''' </summary>
    Public Sub ReportError(ByVal e As Exception)
        If e Is Nothing Then Exit Sub
        DALogReport.WriteLine(e)
        ServiceData.DataAccess.ReportAnomaly(e, 0)
    End Sub

    ''' <summary>
    ''' Plain text only goes to the log file.
    ''' </summary>
    Public Sub ReportError(ByVal str As String)
        If String.IsNullOrEmpty(str) Then Exit Sub
        DALogReport.WriteLine(str, False)
    End Sub

    ''' <summary>
    ''' Clears the callback only if the closing channel is the one registered last, so an older
    ''' channel closing leaves a newer registration in place.
    ''' </summary>
    Public Sub ChannelClosed(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If sender Is CallbackChannel Then Callback = Nothing
        Catch ex As Exception
            ReportError(ex)
        End Try
    End Sub

    Public ReadOnly Property LogHeaderName As String
        Get
            Return "Chat Service"
        End Get
    End Property

    Public ReadOnly Property LogHeaderMessage As String
        Get
            Return String.Format("Listen on port {0}", ServiceData.EBDataAccess.EvtaRioSettings.ChatTCPPort)
        End Get
    End Property

    ''' <summary>
    ''' Writes a chat log line under headerSys, passing this service's header name and port message
    ''' for the header. The second overload takes an exception instead of text.
    ''' </summary>
    Public Function InsertLogLine(ByRef headerSys As Integer, ByVal lineName As String, ByVal lineType As LogLineType, ByVal statusType As LogStatusType, ByVal message As String, Optional ByVal details As String = Nothing, Optional ByVal detailsSys As Integer = 0) As Object
        Return ServiceData.EBDataAccess.InsertLogLine(headerSys, lineName, lineType, statusType, message, details, detailsSys, LogHeaderName, LogHeaderType.DatabaseLog, LogStatusType.Successfull, LogHeaderMessage)
    End Function

    Public Function InsertLogLine(ByRef headerSys As Integer, ByVal lineName As String, ByVal lineType As LogLineType, ByVal statusType As LogStatusType, ByVal message As Exception, Optional ByVal details As String = Nothing, Optional ByVal detailsSys As Integer = 0) As Object
        Return ServiceData.EBDataAccess.InsertLogLine(headerSys, lineName, lineType, statusType, message, details, detailsSys, LogHeaderName, LogHeaderType.DatabaseLog, LogStatusType.Successfull, LogHeaderMessage)
    End Function

    ''' <summary>
    ''' Restarts from a clean state. It stops a running service, does nothing when chat and TAPI are
    ''' both disabled, drops all client entries, resets chat status in the database, and listens.
    ''' With TAPI enabled it also registers TAPI with the configured provider. A failure is reported
    ''' and logged under a new failure header.
    ''' </summary>
    Public Sub Start() Implements IWSRun.Start
        Try
            If IsRunning Then [Stop]()
            If Not ServiceData.EBDataAccess.EvtaRioSettings.ChatEnabled And Not ServiceData.EBDataAccess.EvtaRioSettings.TAPIEnabled Then Exit Sub
            clients.Clear()
            ServiceData.EBDataAccess.UpdateChatStatus(Nothing)
            StartListen()
            If ServiceData.EBDataAccess.EvtaRioSettings.TAPIEnabled Then
                tapiObj = New GlobalTAPI.TAPI
                Dim LineOpened As Integer
                AddHandler tapiObj.AddressStatusChanged, AddressOf tapiObject_AddressStatusChanged
                ' RegisterTAPI's result is logged and stored as the number of lines opened.
                LineOpened = tapiObj.RegisterTAPI(ServiceData.EBDataAccess.EvtaRioSettings.TAPITSPProviderName)
                DALogReport.WriteLine(String.Format("[TAPI Start]: Number Of TAPI Opened Lines is: {0}", LineOpened.ToString), False)
                TAPIheaderSys = ServiceData.EBDataAccess.InsertLogHeader("TAPI Service", LogHeaderType.TAPIEventLog, LogStatusType.Successfull, CStr("TAPI"), Nothing, 0)
                ServiceData.EBDataAccess.InsertLogLine(TAPIheaderSys, "TAPI Start", LogLineType.EnterProgram, LogStatusType.Successfull, "TAPI Service Start Listen to " + LineOpened.ToString + " lines", "", 0, "TAPI Service", LogHeaderType.TAPIEventLog, LogStatusType.Successfull, CStr("TAPI"))
            End If
            ' StartListen already set the flag; this second assignment runs the setter again,
            ' which re-enables the timers and notifies the callback.
            IsRunning = True
        Catch ex As Exception
            ReportError(ex)
            headerSys = ServiceData.EBDataAccess.InsertLogHeader("Chat Service", LogHeaderType.DatabaseLog, LogStatusType.Failure, ex, String.Format("Attemp to listen on port {0}", ServiceData.EBDataAccess.EvtaRioSettings.ChatTCPPort))
        End Try
    End Sub

    ''' <summary>
    ''' Opens or reopens the listener on ChatTCPPort, reusing the socket object and closing it first
    ''' if it is in any state other than Closed. serverListener_ErrorReceived also calls it to
    ''' recover without dropping clients. Each call opens a new log header, so later chat log lines
    ''' go under it.
    ''' </summary>
    Public Sub StartListen()
        If Not ServiceData.EBDataAccess.EvtaRioSettings.ChatEnabled AndAlso Not ServiceData.EBDataAccess.EvtaRioSettings.TAPIEnabled Then Exit Sub
        If serverListener Is Nothing Then
            serverListener = New Winsock
            serverListener.LegacySupport = True
        End If
        If serverListener.State <> WinsockStates.Closed Then serverListener.Close()
        serverListener.Listen(ServiceData.EBDataAccess.EvtaRioSettings.ChatTCPPort)
        IsRunning = True
        serverChatSession.DateConnected = DateTime.Now
        headerSys = ServiceData.EBDataAccess.InsertLogHeader(LogHeaderName, LogHeaderType.DatabaseLog, LogStatusType.Successfull, LogHeaderMessage)
        InsertLogLine(headerSys, "Start Chat Service", LogLineType.EnterProgram, LogStatusType.Successfull, LogHeaderMessage)
        statusCallback.Add(New Item(Of String, Integer)(String.Format("Chat Service started on '{0}'", serverChatSession.DateConnected), Color.Green.ToArgb))
    End Sub

    ''' <summary>
    ''' Closes the listener if it is listening, pops and closes every client socket, and resets chat
    ''' status in the database. The stop is logged only if the listener was listening. It then
    ''' clears the UI queues and shuts down TAPI.
    ''' </summary>
    Public Sub [Stop]() Implements IWSRun.Stop
        Try
            Dim elem As MapItem(Of UserChatSession, Winsock)
            Dim serverListening As Boolean = False

            If serverListener IsNot Nothing AndAlso serverListener.State = WinsockStates.Listening Then
                serverListener.Close()
                serverListening = True
            End If

            While clients.Count > 0
                ' Pop takes the entry out of clients before its socket is closed, so the socket's
                ' own event handlers no longer find it.
                elem = clients.Pop
                If elem.Value.State <> WinsockStates.Closed AndAlso elem.Value.State <> WinsockStates.Closing Then elem.Value.Close()
            End While
            ServiceData.EBDataAccess.UpdateChatStatus(Nothing)
            If serverListening Then
                InsertLogLine(headerSys, "Chat Service is stopped", LogLineType.ExitProgram, LogStatusType.Successfull, String.Empty)
                statusCallback.Add(New Item(Of String, Integer)(String.Format("Chat Service stopped on '{0}'", DateTime.Now), Color.Green.ToArgb))
            End If
            IsRunning = False
            infoCallback.Clear()
            statusCallback.Clear()
            msgCallback.Clear()
            userCallback.Clear()

            ' The TAPI handler is detached after Shutdown and the object released, so a later
            ' Start creates a fresh one.
            If tapiObj IsNot Nothing Then
                tapiObj.Shutdown()
                RemoveHandler tapiObj.AddressStatusChanged, AddressOf tapiObject_AddressStatusChanged
                tapiObj = Nothing
                DALogReport.WriteLine("[TAPI Stop]: TAPI Stoped", False)
                ServiceData.EBDataAccess.InsertLogLine(TAPIheaderSys, "TAPI Stop", LogLineType.ExitProgram, LogStatusType.Successfull, "TAPI Service Stopped", "", 0, "TAPI Service", LogHeaderType.TAPIEventLog, LogStatusType.Successfull, CStr("TAPI"))
            End If

        Catch ex As Exception
            ReportError(ex)
            InsertLogLine(headerSys, "Chat Service", LogLineType.ExitProgram, LogStatusType.Failure, ex)
        End Try
    End Sub

    Private ReadOnly Property IWSRun_IsRunning As Boolean Implements IWSRun.IsRunning
        Get
            Return IsRunning
        End Get
    End Property

    ''' <summary>
    ''' Clears the settings cache so fresh values are read, then runs the same restart as a settings
    ''' change.
    ''' </summary>
    Public Sub RefreshChatSettings() Implements IChatService.RefreshChatSettings
        Try
            DACommonSettings.ClearCache()
            EvtaRioSettings_ChatEnabledChanged(New Object, EventArgs.Empty)
        Catch ex As Exception
            ReportError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Entry point for raw protocol text from the WCF client. Each message extracted from it is
    ''' routed the same way as a relayed client message.
    ''' </summary>
    Public Sub SendMessage(ByVal rawMessages As String) Implements IChatService.SendMessage
        Try
            If String.IsNullOrEmpty(rawMessages) Then Exit Try
            Dim msgList As ArrayList(Of ChatMessage) = ChatMessage.Extract(rawMessages)
            For Each itm As ChatMessage In msgList
                SendMessage(itm)
            Next
        Catch ex As Exception
            ReportError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sends the text as a separate Server Broadcasting message to each listed socket ID still in
    ''' clients; unknown IDs are skipped. Every copy gets its own new MessageID and acknowledgement
    ''' flag, so each is tracked and reported if no reply with that ID arrives.
    ''' </summary>
    Public Sub BroadcastMessage(ByVal message As String, ByVal toSocketID As List(Of Guid)) Implements IChatService.BroadcastMessage
        Try
            Dim value As MapItem(Of UserChatSession, Winsock)
            Dim newMsg As ChatMessage
            For Each elem As Guid In toSocketID
                value = clients.Item(New UserChatSession(elem))
                If value IsNot Nothing Then
                    newMsg = New ChatMessage
                    CopyInfo(serverChatSession, newMsg)
                    newMsg.Message = message
                    newMsg.ContentType = ContectType.Text
                    newMsg.ChatMessageType = ChatMessageType.Server
                    newMsg.Offset = CommonDataAccess.ClientTimeZoneOffsetShared
                    newMsg.TimeStamp = DateTime.Now
                    newMsg.ToUserName.Clear()

                    newMsg.ToUserName.Add(value.Key.UserName)
                    newMsg.IsEncrypted = value.Key.IsEncrypted
                    newMsg.ChatMessageAction = ChatMessageAction.Broadcasting
                    newMsg.MessageID = Guid.NewGuid
                    newMsg.IsAckEnabled = True
                    newMsg.ChatVersion = value.Key.ChatVersion
                    newMsg.ApplicationName = serverChatSession.AppName
                    newMsg.ApplicationVersion = serverChatSession.AppVersion
                    msgCallback.Add(newMsg)
                    SendMessageInternal(value.Value, newMsg)
                End If
            Next
        Catch ex As Exception
            ReportError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only closes the sockets; the entries leave clients through the state-change and disconnect
    ''' handlers.
    ''' </summary>
    Public Sub DisconnectUser(ByVal socketIDList As List(Of Guid)) Implements IChatService.DisconnectUser
        Try
            Dim value As MapItem(Of UserChatSession, Winsock)
            For Each elem As Guid In socketIDList
                value = clients.Item(New UserChatSession(elem))
                If value IsNot Nothing AndAlso value.Value.State <> WinsockStates.Closed AndAlso value.Value.State <> WinsockStates.Closing Then
                    value.Value.Close()
                End If
            Next
        Catch ex As Exception
            ReportError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the blocked flag on the session and queues a user-change item, so the UI receives the
    ''' updated session on the next callback tick.
    ''' </summary>
    Public Sub BlockUser(ByVal socketID As Guid, ByVal isBlocked As Boolean) Implements IChatService.BlockUser

        Try
            Dim value As MapItem(Of UserChatSession, Winsock)
            value = clients.Item(New UserChatSession(socketID))
            If value Is Nothing Then Exit Try
            value.Key.IsBlocked = isBlocked
            userCallback.Add(New Item(Of Boolean, UserChatSession)(True, value.Key))

        Catch ex As Exception
            ReportError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sends connected, identified sessions to the callback in numbered batches of at most N =
    ''' ChatMaxUsersPerTransaction. With N = 10, 25 users give batches 0, 1 and 2 of 10, 10 and 5.
    ''' Exactly 20 give two full batches plus an empty batch 2, and no users give one empty batch 0.
    ''' Nothing is sent without a registered callback.
    ''' </summary>
    Public Sub GetOnlineUsers() Implements IChatService.GetOnlineUsers
        Dim userList As New List(Of List(Of UserChatSession))
        Dim userIndex As Integer
        Dim onlineUsersToReturn As List(Of UserChatSession)
        Try
            If Callback Is Nothing Then Exit Try
            onlineUsersToReturn = New List(Of UserChatSession)(ServiceData.EBDataAccess.EvtaRioSettings.ChatMaxUsersPerTransaction)
            For Each elem As MapItem(Of UserChatSession, Winsock) In clients
                If elem.Key.ContactSys > 0 And elem.Value.State = WinsockStates.Connected Then
                    onlineUsersToReturn.Add(elem.Key)
                    If onlineUsersToReturn.Count >= ServiceData.EBDataAccess.EvtaRioSettings.ChatMaxUsersPerTransaction Then
                        userList.Add(onlineUsersToReturn)
                        onlineUsersToReturn = New List(Of UserChatSession)(ServiceData.EBDataAccess.EvtaRioSettings.ChatMaxUsersPerTransaction)
                    End If
                End If
            Next
            If userList.Count = 0 OrElse onlineUsersToReturn.Count < ServiceData.EBDataAccess.EvtaRioSettings.ChatMaxUsersPerTransaction Then
                userList.Add(onlineUsersToReturn)
            End If
            userIndex = 0
            For Each olu As List(Of UserChatSession) In userList
                Callback.GetOnlineUsersResult(userIndex, olu)
                userIndex += 1
            Next
        Catch ex As Exception
            ReportError(ex)
        End Try
    End Sub

    Public Function IsChatServiceRunning() As Boolean Implements IChatService.IsChatServiceRunning
        Try
            Return IsRunning
        Catch ex As Exception
            ReportError(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reports which of the given socket IDs have no entry in clients, counting a negative
    ''' BinarySearch result as not found. The callback is called only when at least one ID is
    ''' offline.
    ''' </summary>
    Public Sub VerifyOnlineUser(ByVal socketIDList As List(Of Guid)) Implements IChatService.VerifyOnlineUser
        Dim userIndex As Integer
        Dim userOfflist As New List(Of Guid)
        Try
            For Each socketID As Guid In socketIDList
                userIndex = clients.BinarySearch(New UserChatSession(socketID))
                If userIndex < 0 Then
                    userOfflist.Add(socketID)
                End If
            Next
            If userOfflist.Count > 0 AndAlso Callback IsNot Nothing Then
                Callback.OfflineUser(userOfflist)
            End If
        Catch ex As Exception
            ReportError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Takes the callback of the calling WCF client. A new registration replaces the previous one,
    ''' so only the last registered client receives events.
    ''' </summary>
    Public Sub RegisterCallback() Implements WSCommon.IRegisterCallback.RegisterCallback
        Try
            Callback = OperationContext.Current.GetCallbackChannel(Of IChatServiceCallback)()
            CallbackChannel = OperationContext.Current.Channel
            AddHandler OperationContext.Current.Channel.Closed, AddressOf ChannelClosed
        Catch ex As Exception
            ReportError(ex)
        End Try
    End Sub

    Public Sub UnregisterCallback() Implements WSCommon.IRegisterCallback.UnregisterCallback
        Try
            Callback = Nothing
        Catch ex As Exception
            ReportError(ex)
        End Try
    End Sub

    Public Function IsRegistered() As Boolean Implements WSCommon.IRegisterCallback.IsRegistered
        Try
            If Not Callback Is Nothing Then Return True
        Catch ex As Exception
            ReportError(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Wires the five socket events of every entry added to clients to this class's handlers.
    ''' </summary>
    Private Sub clientsChatSessionInfo_Inserted(ByVal sender As Object, ByVal e As EventArgs(Of MapItem(Of UserChatSession, Winsock))) Handles clients.Inserted
        Try
            AddHandler e.Tag.Value.DataArrival, AddressOf clients_DataArrival
            AddHandler e.Tag.Value.Disconnected, AddressOf clients_Disconnected
            AddHandler e.Tag.Value.ErrorReceived, AddressOf clients_ErrorReceived
            AddHandler e.Tag.Value.StateChanged, AddressOf clients_StateChanged
            AddHandler e.Tag.Value.SendMessageResult, AddressOf clients_SendMessageResult
        Catch ex As Exception
            ReportError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' For each entry leaving clients, marks the contact offline in the database when the lookup
    ''' finds no session left with that user name. It then detaches the socket handlers. For
    ''' identified users other than "0", it logs the logoff and queues a False user item and a gray
    ''' status line.
    ''' </summary>
    Private Sub clientsChatSessionInfo_Removed(ByVal sender As Object, ByVal e As EventArgs(Of MapItem(Of UserChatSession, Winsock))) Handles clients.Removed
        Dim str As String
        Try
            Try
                If e.Tag.Key.UserName <> "0" AndAlso e.Tag.Key.ContactSys > 0 AndAlso FindClientsChatSessionInfoByUserName(e.Tag.Key.UserName).Count = 0 Then
                    ServiceData.EBDataAccess.UpdateChatStatus(e.Tag.Key.ContactSys, False)
                End If
            Catch ex As Exception
                ReportError(ex)
            End Try
            RemoveHandler e.Tag.Value.DataArrival, AddressOf clients_DataArrival
            RemoveHandler e.Tag.Value.Disconnected, AddressOf clients_Disconnected
            RemoveHandler e.Tag.Value.ErrorReceived, AddressOf clients_ErrorReceived
            RemoveHandler e.Tag.Value.StateChanged, AddressOf clients_StateChanged
            RemoveHandler e.Tag.Value.SendMessageResult, AddressOf clients_SendMessageResult
            If e.Tag.Key.UserName <> "0" AndAlso e.Tag.Key.ContactSys > 0 Then
                str = String.Format("User '{0}' logged off", e.Tag.Key.UserName)
                Try
                    InsertLogLine(headerSys, str, LogLineType.UserLoggedOff, LogStatusType.Successfull, String.Empty, Nothing, e.Tag.Key.ContactSys)
                Catch ex As Exception
                    ReportError(ex)
                End Try
                userCallback.Add(New Item(Of Boolean, UserChatSession)(False, e.Tag.Key))
                statusCallback.Add(New Item(Of String, Integer)(String.Format("{0} @ {1}", str, DateTime.Now.ToString), Color.Gray.ToArgb))
            End If
        Catch ex As Exception
            ReportError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Completion handler for an offline-status update, mirroring OnUpdateChatStatusOnline. Entries
    ''' for user "0" are skipped, and a failure is only logged, with no socket action.
    ''' </summary>
    Private Sub OnUpdateChatStatusOffline(ByVal sender As Object, ByVal e As EventArgs(Of Object, Exception))
        Try
            Dim userInfo As MapItem(Of UserChatSession, Winsock) = Nothing
            userInfo = TryCast(e.Data, MapItem(Of UserChatSession, Winsock))
            If userInfo IsNot Nothing Then
                If userInfo.Key.UserName = "0" Then Exit Sub
                Dim str As String = Nothing
                If e.Tag Is Nothing Then
                    str = String.Format("User '{0}' logged off", userInfo.Key.UserName)
                    InsertLogLine(headerSys, str, LogLineType.UserLoggedOff, LogStatusType.Successfull, String.Empty, Nothing, userInfo.Key.ContactSys)
                Else
                    str = String.Format("User '{0}' failed to log off", userInfo.Key.UserName)
                    InsertLogLine(headerSys, str, LogLineType.UserLoggedOff, LogStatusType.Failure, AdvMessageBox.PrintExceptionRec(e.Tag), Nothing, userInfo.Key.ContactSys)
                End If
            End If
        Catch ex As Exception
            DALogReport.WriteLine(ex)
            ServiceData.DataAccess.ReportAnomaly(ex, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Cancels queuing when neither message display option is on, which makes msgCallback.Add a
    ''' no-op.
    ''' </summary>
    Private Sub msgCallback_Inserting(ByVal sender As Object, ByVal e As CancelEventArgs(Of ChatMessage)) Handles msgCallback.Inserting
        Try
            If Not ServiceData.EBDataAccess.EvtaRioSettings.DisplayChatMessages AndAlso Not ServiceData.EBDataAccess.EvtaRioSettings.DisplayChatRawMessages Then e.Cancel = True
        Catch ex As Exception
            DALogReport.WriteLine(ex)
            ServiceData.DataAccess.ReportAnomaly(ex, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Cancels queuing while status display is off, which makes statusCallback.Add a no-op.
    ''' </summary>
    Private Sub statusCallback_Inserting(ByVal sender As Object, ByVal e As CancelEventArgs(Of Item(Of String, Integer))) Handles statusCallback.Inserting
        Try
            If Not ServiceData.EBDataAccess.EvtaRioSettings.DisplayStatusMessages Then e.Cancel = True
        Catch ex As Exception
            DALogReport.WriteLine(ex)
            ServiceData.DataAccess.ReportAnomaly(ex, 0)
        End Try
    End Sub

End Class
