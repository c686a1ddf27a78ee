Imports System.Net.Sockets
Imports Winsocks

Public Class ChatWireTests

    Private Shared Function RoundTrip(ByVal message As ChatMessage, ByRef raw As String) As ChatMessage
        raw = message.Generate()
        Return ChatMessage.Extract(raw).Single()
    End Function

    <Fact>
    Public Sub MessagesSurviveEveryWireForm()
        Dim raw As String = Nothing
        Dim v1 As ChatMessage = ChatMessage.Create(ChatMessageType.Message, Nothing, 5, "Ann Lee", "ann", "hello there")
        v1.ChatVersion = New Version(1, 0)
        v1.ToUserName.Add("bob")
        Dim back As ChatMessage = RoundTrip(v1, raw)
        Assert.StartsWith("<MSG_STRING>MESSAGE|", raw)
        Assert.Equal(ChatMessageType.Message, back.ChatMessageType)
        Assert.Equal("hello there", back.Message)
        Assert.Equal("ann", back.FromUserName)
        Assert.Equal(5, back.FromContactSys)
        Assert.Equal({"bob"}, back.ToUserName.ToArray())

        Dim xml As ChatMessage = ChatMessage.Create(ChatMessageType.Message, Nothing, 5, "Ann Lee", "ann", "over XML")
        xml.ChatVersion = New Version(2, 0)
        xml.ToUserName.Add("bob")
        back = RoundTrip(xml, raw)
        Assert.StartsWith("<MSG_STRING>" & ChatMessage.ModeXML, raw)
        Assert.Equal("over XML", back.Message)
        Assert.Equal(xml.MessageID, back.MessageID)

        Dim lengthy As ChatMessage = ChatMessage.Create(ChatMessageType.Message, Nothing, 5, "Ann Lee", "ann", String.Concat(Enumerable.Repeat("a long line of chat ", 400)))
        lengthy.ChatVersion = New Version(2, 0)
        back = RoundTrip(lengthy, raw)
        Assert.StartsWith("<MSG_STRING>" & ChatMessage.ModeXMLCompressed, raw)
        Assert.Equal(lengthy.Message, back.Message)

        Dim secret As ChatMessage = ChatMessage.Create(ChatMessageType.Message, Nothing, 5, "Ann Lee", "ann", "for your eyes only")
        secret.ChatVersion = New Version(2, 0)
        secret.IsEncrypted = True
        back = RoundTrip(secret, raw)
        Assert.Contains(ChatMessage.EncryptedTag, raw)
        Assert.DoesNotContain("for your eyes only", raw)
        Assert.True(back.IsEncrypted)
        Assert.Equal("for your eyes only", back.Message)
    End Sub

    <Fact>
    Public Sub AListenerAndAClientExchangeText()
        Dim port As Integer = New Random().Next(30000, 40000)
        Dim listener As New Winsock
        Dim served As New Winsock
        Dim received As String = Nothing
        Dim gotData As New Threading.ManualResetEventSlim
        Dim gone As New Threading.ManualResetEventSlim
        AddHandler listener.ConnectionRequest, Sub(s, e) served.Accept(e.Client)
        AddHandler served.DataArrival, Sub(s, e)
                                           received = served.Get(Of String)()
                                           gotData.Set()
                                       End Sub
        AddHandler served.Disconnected, Sub(s, e) gone.Set()
        listener.Listen(port)
        Try
            Using client As New TcpClient("127.0.0.1", port)
                Dim stream As NetworkStream = client.GetStream()
                Dim hello As Byte() = Text.Encoding.UTF8.GetBytes("<MSG_STRING>PING|</MSG_STRING>")
                stream.Write(hello, 0, hello.Length)
                Assert.True(gotData.Wait(TimeSpan.FromSeconds(10)))
                Assert.Equal("<MSG_STRING>PING|</MSG_STRING>", received)

                served.Send("PONG")
                Dim buffer(15) As Byte
                Dim count As Integer = stream.Read(buffer, 0, buffer.Length)
                Assert.Equal("PONG", Text.Encoding.UTF8.GetString(buffer, 0, count))
            End Using
            Assert.True(gone.Wait(TimeSpan.FromSeconds(10)))
            Assert.Equal(WinsockStates.Closed, served.State)
        Finally
            listener.Close()
        End Try
        Assert.Equal(WinsockStates.Closed, listener.State)
    End Sub
End Class
