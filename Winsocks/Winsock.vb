Imports System.Net
Imports System.Net.Sockets
Imports System.Text

''' <summary>
''' Closing lasts only while Close runs. Lost ignores failures seen in Closing or Closed, so the
''' receive that fails because Close shut the socket raises neither ErrorReceived nor Disconnected.
''' </summary>
Public Enum WinsockStates
    Closed
    Listening
    Connected
    Closing
End Enum

Public Class WinsockConnectionRequestEventArgs
    Inherits EventArgs

    Public ReadOnly Property Client As Socket
    Public ReadOnly Property ClientIP As String

    Public Sub New(ByVal client As Socket)
        Me.Client = client
        ' The cast holds for sockets accepted by a TcpListener, whose remote end point is an
        ' IPEndPoint. The address is read once, here, while the socket is still open.
        ClientIP = DirectCast(client.RemoteEndPoint, IPEndPoint).Address.ToString()
    End Sub
End Class

Public Class WinsockDataArrivalEventArgs
    Inherits EventArgs

    Public ReadOnly Property TotalBytes As Integer
    Public ReadOnly Property SourceIP As String
    Public ReadOnly Property SourcePort As Integer

    Public Sub New(ByVal totalBytes As Integer, ByVal source As IPEndPoint)
        Me.TotalBytes = totalBytes
        SourceIP = source.Address.ToString()
        SourcePort = source.Port
    End Sub
End Class

Public Class WinsockErrorReceivedEventArgs
    Inherits EventArgs

    Public ReadOnly Property ErrorCode As SocketError
    Public ReadOnly Property Message As String
    Public ReadOnly Property InnerException As Exception

    ''' <summary>
    ''' ErrorCode comes from a SocketException. Any other exception, such as the
    ''' ObjectDisposedException or InvalidOperationException this class catches, gets the generic
    ''' SocketError.SocketError.
    ''' </summary>
    Public Sub New(ByVal ex As Exception)
        InnerException = ex
        Message = ex.Message
        Dim failure As SocketException = TryCast(ex, SocketException)
        ErrorCode = If(failure Is Nothing, SocketError.SocketError, failure.SocketErrorCode)
    End Sub

    Public ReadOnly Property PrintExceptionRec As String
        Get
            Return HelperLibrary.AdvMessageBox.PrintExceptionRec(InnerException)
        End Get
    End Property
End Class

Public Class WinsockStateChangedEventArgs
    Inherits EventArgs

    Public ReadOnly Property OldState As WinsockStates
    Public ReadOnly Property NewState As WinsockStates

    Public Sub New(ByVal oldState As WinsockStates, ByVal newState As WinsockStates)
        Me.OldState = oldState
        Me.NewState = newState
    End Sub
End Class

''' <summary>
''' A TCP socket with events: it listens (ConnectionRequest for each client that connects) or
''' serves one accepted client (DataArrival for each block received, Get to take the text,
''' Send to write text). Text goes over the wire as UTF-8 with no framing of its own. Events are
''' raised on socket threads.
''' </summary>
Public Class Winsock
    Private listener As TcpListener
    Private client As Socket
    ''' <summary>
    ''' Guarded by SyncLock because DataReceived appends on an I/O thread while Get may run on any
    ''' other thread.
    ''' </summary>
    Private ReadOnly received As New StringBuilder
    ''' <summary>
    ''' The decoder keeps state between blocks. When a block ends on the first byte of a 2-byte
    ''' UTF-8 character, that byte gives no char yet and is joined with its second byte from the
    ''' next block, so the character is not broken.
    ''' </summary>
    Private ReadOnly decoder As Decoder = Encoding.UTF8.GetDecoder()
    ''' <summary>
    ''' One 8 KB buffer is reused for every block and refilled only after DataReceived has decoded
    ''' the previous one. Send locks on it only to keep sends one at a time.
    ''' </summary>
    Private ReadOnly buffer(8191) As Byte
    Private stateValue As WinsockStates = WinsockStates.Closed

    Public Event ConnectionRequest(ByVal sender As Object, ByVal e As WinsockConnectionRequestEventArgs)
    Public Event DataArrival(ByVal sender As Object, ByVal e As WinsockDataArrivalEventArgs)
    Public Event Disconnected(ByVal sender As Object, ByVal e As EventArgs)
    Public Event ErrorReceived(ByVal sender As Object, ByVal e As WinsockErrorReceivedEventArgs)
    Public Event StateChanged(ByVal sender As Object, ByVal e As WinsockStateChangedEventArgs)
    Public Event SendMessageResult(ByVal sender As Object, ByVal e As HelperLibrary.EventArgs(Of Object, Exception))

    ''' <summary>Raw text with no packet header of its own; kept for the callers that set it.</summary>
    Public Property LegacySupport As Boolean

    Public ReadOnly Property State As WinsockStates
        Get
            Return stateValue
        End Get
    End Property

    Public ReadOnly Property RemotePort As Integer
        Get
            Return DirectCast(client.RemoteEndPoint, IPEndPoint).Port
        End Get
    End Property

    ''' <summary>
    ''' Does a reverse DNS lookup on each read, which can take time. When the lookup fails with a
    ''' SocketException, the dotted address is returned instead.
    ''' </summary>
    Public ReadOnly Property RemoteHost As String
        Get
            Dim address As IPAddress = DirectCast(client.RemoteEndPoint, IPEndPoint).Address
            Try
                Return Dns.GetHostEntry(address).HostName
            Catch ex As SocketException
                Return address.ToString()
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Raises StateChanged only on a real change, so a call with the current state raises nothing.
    ''' </summary>
    Private Sub ChangeState(ByVal newState As WinsockStates)
        Dim oldState As WinsockStates = stateValue
        If oldState = newState Then Exit Sub
        stateValue = newState
        RaiseEvent StateChanged(Me, New WinsockStateChangedEventArgs(oldState, newState))
    End Sub

    Private Sub RaiseError(ByVal ex As Exception)
        RaiseEvent ErrorReceived(Me, New WinsockErrorReceivedEventArgs(ex))
    End Sub

    ''' <summary>Listens on every interface of the machine at port.</summary>
    Public Sub Listen(ByVal port As Integer)
        listener = New TcpListener(IPAddress.Any, port)
        listener.Start()
        ' The state becomes Listening before the first accept is posted, so StateChanged handlers
        ' run before any ConnectionRequest.
        ChangeState(WinsockStates.Listening)
        listener.BeginAcceptSocket(AddressOf Accepted, listener)
    End Sub

    ''' <summary>
    ''' The listener travels in AsyncState so the callback knows which listener it came from. After
    ''' Close stops the listener and clears the field, its pending accept ends here with
    ''' ObjectDisposedException or a SocketException and is dropped with no error.
    ''' </summary>
    Private Sub Accepted(ByVal result As IAsyncResult)
        Dim source As TcpListener = DirectCast(result.AsyncState, TcpListener)
        Dim newClient As Socket
        Try
            newClient = source.EndAcceptSocket(result)
        Catch ex As ObjectDisposedException
            Exit Sub
        Catch ex As SocketException
            If source Is listener AndAlso stateValue = WinsockStates.Listening Then RaiseError(ex)
            Exit Sub
        End Try
        Try
            ' The next accept is posted before ConnectionRequest is raised, so a slow handler does
            ' not hold back further clients. If the listener was stopped meanwhile, the failure to
            ' post is ignored.
            source.BeginAcceptSocket(AddressOf Accepted, source)
        Catch ex As Exception When TypeOf ex Is ObjectDisposedException OrElse TypeOf ex Is InvalidOperationException
        End Try
        ' The new socket is only handed out. This Winsock does not read from it; Accept is what
        ' starts serving a socket.
        RaiseEvent ConnectionRequest(Me, New WinsockConnectionRequestEventArgs(newClient))
    End Sub

    ''' <summary>Serves a client that a listener handed on.</summary>
    Public Sub Accept(ByVal client As Socket)
        ' Connected is set before Receive so that, if the first BeginReceive fails at once, Lost
        ' finds Connected and closes the socket rather than exiting on Closed.
        Me.client = client
        ChangeState(WinsockStates.Connected)
        Receive()
    End Sub

    Private Sub Receive()
        Try
            client.BeginReceive(buffer, 0, buffer.Length, SocketFlags.None, AddressOf DataReceived, client)
        Catch ex As Exception When TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException
            Lost(ex)
        End Try
    End Sub

    Private Sub DataReceived(ByVal result As IAsyncResult)
        Dim source As Socket = DirectCast(result.AsyncState, Socket)
        Dim count As Integer
        Try
            count = source.EndReceive(result)
        Catch ex As Exception When TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException
            ' Only the current client is torn down; a late failure from a socket that Accept has
            ' since replaced is dropped.
            If source Is client Then Lost(ex)
            Exit Sub
        End Try
        ' Zero bytes is the peer's orderly shutdown: Lost runs with no exception, so Disconnected
        ' and Closed are raised but not ErrorReceived.
        If count = 0 Then
            Lost(Nothing)
            Exit Sub
        End If
        ' GetCharCount leaves the decoder's state alone and GetChars updates it, so the array fits
        ' exactly. For example, 5 bytes holding a, b, a 2-byte é and the first byte of another é
        ' give 3 chars, and 1 byte is held back.
        Dim chars(decoder.GetCharCount(buffer, 0, count) - 1) As Char
        decoder.GetChars(buffer, 0, count, chars, 0)
        SyncLock received
            received.Append(chars)
        End SyncLock
        ' Raised after the text is appended, so a handler can call Get at once. TotalBytes is this
        ' block's byte count, not a character count or the total waiting. The next receive is
        ' posted only after handlers return, so DataArrival calls never overlap.
        RaiseEvent DataArrival(Me, New WinsockDataArrivalEventArgs(count, DirectCast(source.RemoteEndPoint, IPEndPoint)))
        Receive()
    End Sub

    ''' <summary>The peer went away: an error (when there is one), then Disconnected and Closed.</summary>
    Private Sub Lost(ByVal ex As Exception)
        If stateValue = WinsockStates.Closed OrElse stateValue = WinsockStates.Closing Then Exit Sub
        If ex IsNot Nothing Then RaiseError(ex)
        client.Close()
        RaiseEvent Disconnected(Me, EventArgs.Empty)
        ChangeState(WinsockStates.Closed)
    End Sub

    ''' <summary>Takes the text received so far.</summary>
    Public Function [Get](Of T)() As T
        SyncLock received
            Dim text As String = received.ToString()
            received.Clear()
            Return CType(CObj(text), T)
        End SyncLock
    End Function

    ''' <summary>Writes the text; SendMessageResult tells how it went.</summary>
    Public Sub Send(ByVal data As Object)
        Dim failure As Exception = Nothing
        Try
            If client Is Nothing OrElse stateValue <> WinsockStates.Connected Then Throw New InvalidOperationException("The socket is not connected.")
            Dim bytes As Byte() = Encoding.UTF8.GetBytes(Convert.ToString(data))
            SyncLock buffer
                client.Send(bytes)
            End SyncLock
        Catch ex As Exception When TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException OrElse TypeOf ex Is InvalidOperationException
            failure = ex
        End Try
        RaiseEvent SendMessageResult(Me, New HelperLibrary.EventArgs(Of Object, Exception)(data, failure))
    End Sub

    ''' <summary>
    ''' Closing is set first, so the pending receive or accept that fails when the sockets close
    ''' below is ignored by Lost and Accepted. Shutdown errors, as on a socket the peer already
    ''' dropped, are swallowed so Close still closes it and reaches Closed.
    ''' </summary>
    Public Sub Close()
        If stateValue = WinsockStates.Closed Then Exit Sub
        ChangeState(WinsockStates.Closing)
        If listener IsNot Nothing Then listener.Stop()
        listener = Nothing
        If client IsNot Nothing Then
            Try
                client.Shutdown(SocketShutdown.Both)
            Catch ex As Exception When TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException
            End Try
            client.Close()
        End If
        ChangeState(WinsockStates.Closed)
    End Sub
End Class
