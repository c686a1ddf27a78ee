''' <summary>
''' Round-trips chat messages through Generate and Extract, with RoundTrip handing back the raw wire
''' string by reference so the test can inspect it. A version 2 message whose text is "a long line
''' of chat " repeated 400 times, 8000 characters, must go out in compressed XML mode and decode
''' unchanged. One flagged IsEncrypted must carry the encrypted tag, hide its text on the wire and
''' decode back to it.
''' </summary>
Public Class ChatWireTests

    Private Shared Function RoundTrip(ByVal message As ChatMessage, ByRef raw As String) As ChatMessage
        raw = message.Generate()
        Return ChatMessage.Extract(raw).Single()
    End Function

    <Fact>
    Public Sub LongMessagesGoCompressedAndSecretOnesEncrypted()
        Dim raw As String = Nothing
        Dim lengthy As ChatMessage = ChatMessage.Create(ChatMessageType.Message, Nothing, 5, "Ann Lee", "ann", String.Concat(Enumerable.Repeat("a long line of chat ", 400)))
        lengthy.ChatVersion = New Version(2, 0)
        Dim back As ChatMessage = RoundTrip(lengthy, raw)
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
End Class
