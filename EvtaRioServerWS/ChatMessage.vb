Imports System.Drawing
Imports System.Xml
Imports System.Xml.Serialization
Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports System.IO
Imports System.Runtime.Serialization
Imports EBLP
Imports System.Text
Imports GlobalTAPI
Imports HelperLibrary
Imports ICSharpCode.SharpZipLib.Zip
Imports RenriVio
Imports DACommon
Imports Winsock.Net

<XmlRoot("ChatMsg", IsNullable:=True, ElementName:="ChatMsg", DataType:="ChatMsg", Namespace:="EBChat"), DataContract(Namespace:="http://www.sytaria.com")> _
Public Class ChatMessage
    Implements ICloneable
    ''' <summary>
    ''' Every frame on the wire sits between StartTag and EndTag. Extract splits the input on both
    ''' tags, so a payload that contains either tag text would be cut into extra frames.
    ''' </summary>
    Public Const StartTag As String = "<MSG_STRING>"
    Public Const EndTag As String = "</MSG_STRING>"

    ''' <summary>
    ''' EncryptedTag comes after the mode prefix and before the ciphertext. Extract looks for it
    ''' only after it has removed a mode prefix, which matches the order Generate writes.
    ''' </summary>
    Public Const EncryptedTag As String = "<ENCRYPTED>"

    ''' <summary>
    ''' These separators belong to the version 1 text format. MessageSeparator divides the header
    ''' fields, and MessageDataSeparator marks where the free message text begins. ToSeparator joins
    ''' recipient names and the fields of one user. SubToSeparator joins user records.
    ''' ChatSessionSeparator, OnlineSeparator and OfflineSeparator frame the window and presence
    ''' block that sits in header field 12.
    ''' </summary>
    Public Const MessageSeparator As String = "|"
    Public Const MessageDataSeparator As String = "<=>"
    Public Const ToSeparator As String = "^"
    Public Const SubToSeparator As String = "*%*"
    Public Const ChatSessionSeparator As String = "<==>"
    Public Const OnlineSeparator As String = "<ON>"
    Public Const OfflineSeparator As String = "<OFF>"

    ''' <summary>
    ''' Extract compares the two connection texts case-insensitively against the Message of version
    ''' 1 server messages to infer a ChatMessageAction. It compares ServerAdmin and AdminMessage
    ''' exactly against FromFullName.
    ''' </summary>
    Public Const ConnectionAccepted As String = "Connection Accepted."
    Public Const ConnectionRefused As String = "Connection Refused"
    Public Const ServerAdmin As String = "ServerAdmin"
    Public Const AdminMessage As String = "Admin Message"
    ''' <summary>
    ''' TAPISeparator joins the fields of a version 1 TAPI message inside Message; see
    ''' SetTAPIMessagesV1 and GetTAPIMessagesV1.
    ''' </summary>
    Public Const TAPISeparator As String = "#$#"

    ''' <summary>
    ''' Mode prefixes are written right after StartTag. A frame with no prefix is version 1 text,
    ''' ModeXML is plain XML, and ModeXMLCompressed is the base64 of a zip archive that holds the
    ''' XML. Neither prefix starts with the other, so Extract can test them in either order.
    ''' </summary>
    Public Const ModeXML As String = "<XML>"
    Public Const ModeXMLCompressed As String = "<XMLCom>"
    ''' <summary>
    ''' generalSer reads every XML frame back into a full ChatMessage. The other serializers are
    ''' used only by Generate, each writing one type-specific wrapper class. All of them are built
    ''' once, when the class is first used, and shared by all instances.
    ''' </summary>
    Protected Shared generalSer As New XmlSerializer(GetType(ChatMessage))
    Protected Shared messageSer As New XmlSerializer(GetType(XChatMsgMessage))
    Protected Shared serverSer As New XmlSerializer(GetType(XChatMsgServer))
    Protected Shared pingPongSer As New XmlSerializer(GetType(XChatMsg))
    Protected Shared connectionRequestSer As New XmlSerializer(GetType(XChatMsgConnectionRequest))
    Protected Shared tapiSer As New XmlSerializer(GetType(XChatMsgTAPI))
    Protected Shared metaDataSer As New XmlSerializer(GetType(XChatMsgMetaData))
    ''' <summary>
    ''' One shared encryptor serves both directions: Extract uses it for frames marked with
    ''' EncryptedTag, and Generate uses it when IsEncrypted is set.
    ''' </summary>
    Protected Shared enc As ChatEncryption = New ChatEncryption

    Private chatMessageType_Renamed As ChatMessageType
    Private chatMessageAction_Renamed As ChatMessageAction

    Private offset_Renamed As TimeSpan
    Private timeStamp_Renamed As DateTime
    Private organizationSys_Renamed As Integer
    Private fromContactSys_Renamed As Integer
    Private chatFontSize_Renamed As Single
    Private fromFullName_Renamed As String
    Private fromUserName_Renamed As String
    Private contentType_Renamed As ContectType
    Private message_Renamed As String
    Private rawMessage_Renamed As String
    Private organizationName_Renamed As String
    Private ext_Renamed As String
    Private applicationName_Renamed As String
    Private chatFontName_Renamed As String
    ''' <summary>
    ''' The list is created inline so that Clear and ExtractV1 can add to or empty it without
    ''' creating it first. The property setter can still replace it with Nothing, and ToUserNameStr
    ''' and Clear need it to be non-Nothing.
    ''' </summary>
    Private toUserName_Renamed As ArrayList(Of String) = New ArrayList(Of String)
    ''' <summary>
    ''' Guid.Empty means the message is tied to no chat window; GenerateV1 writes the presence block
    ''' only when WindowID differs from it.
    ''' </summary>
    Private windowID_Renamed As Guid = Guid.Empty
    Private messageID_Renamed As Guid
    Private onlineUser_Renamed As ArrayList(Of UserInfo) = New ArrayList(Of UserInfo)
    Private offlineUser_Renamed As ArrayList(Of UserInfo) = New ArrayList(Of UserInfo)
    ''' <summary>
    ''' Extract sets this flag to record whether the received frame carried EncryptedTag, and
    ''' Generate reads it to decide whether to encrypt the payload.
    ''' </summary>
    Private encrypted As Boolean
    Private headerAndFooter As Boolean
    Private isAckEnabled_Renamed As Boolean
    Private applicationVersion_Renamed As Version
    Private chatVersion_Renamed As Version
    Private data_Renamed As Object
    Private tag_Renamed As Object
    Private chatFontColor_Renamed As Color

    Private chatFontStyle_Renamed As FontStyle

    Private tapiAddressStatus_Renamed As AddressStatusChangedEventArgs

    ''' <summary>
    ''' Data is caller-owned. Clone copies it by reference, so a clone and its original point to the
    ''' same object.
    ''' </summary>
    Public Property Data() As Object
        Get
            Return data_Renamed
        End Get
        Set(ByVal value As Object)
            data_Renamed = value
        End Set
    End Property

    Public Property ContentType() As ContectType
        Get
            Return contentType_Renamed
        End Get
        Set(ByVal value As ContectType)
            contentType_Renamed = value
        End Set
    End Property

    <XmlElement(ElementName:="Action")> _
    Public Property ChatMessageAction() As ChatMessageAction
        Get
            Return chatMessageAction_Renamed
        End Get
        Set(ByVal value As ChatMessageAction)
            chatMessageAction_Renamed = value
        End Set
    End Property
    <XmlAttribute(AttributeName:="FontName")> _
    Public Property ChatFontName() As String
        Get
            Return chatFontName_Renamed
        End Get
        Set(ByVal value As String)
            chatFontName_Renamed = value
        End Set
    End Property
    <XmlAttribute(AttributeName:="FontStyle")> _
    Public Property ChatFontStyle() As FontStyle
        Get
            Return chatFontStyle_Renamed
        End Get
        Set(ByVal value As FontStyle)
            chatFontStyle_Renamed = value
        End Set
    End Property
    ''' <summary>
    ''' The colour is excluded from XML and travels only as the integer in ChatFontColorARGB.
    ''' </summary>
    <XmlIgnore()> _
    Public Property ChatFontColor() As Color
        Get
            Return chatFontColor_Renamed
        End Get
        Set(ByVal value As Color)
            chatFontColor_Renamed = value
        End Set
    End Property
    ''' <summary>
    ''' This property round-trips the colour as a 32-bit ARGB integer. For example, Color.Red gives
    ''' ToArgb &amp;HFFFF0000, which is -65536 as an Integer. Setting the value back gives a colour
    ''' with the same ARGB components, but it is no longer a named colour.
    ''' </summary>
    <XmlAttribute(AttributeName:="FontColor")> _
    Public Property ChatFontColorARGB() As Integer
        Get
            Return ChatFontColor.ToArgb()
        End Get
        Set(ByVal value As Integer)
            ChatFontColor = Color.FromArgb(value)
        End Set
    End Property
    <XmlAttribute(AttributeName:="FontSize")> _
    Public Property ChatFontSize() As Single
        Get
            Return chatFontSize_Renamed
        End Get
        Set(ByVal value As Single)
            chatFontSize_Renamed = value
        End Set
    End Property
    ''' <summary>
    ''' Warning: when using the XML Serializer to deserialize a Guid object with the value 0,
    ''' The XML Serializer will fail to convert before reaching the end of the file. Strange...
    ''' </summary>
    <XmlAttribute(AttributeName:="MsgID")> _
    Public Property MessageID() As Guid
        Get
            Return messageID_Renamed
        End Get
        Set(ByVal value As Guid)
            messageID_Renamed = value
        End Set
    End Property

    Public Property HasHeaderAndFooter() As Boolean
        Get
            Return headerAndFooter
        End Get
        Set(ByVal value As Boolean)
            headerAndFooter = value
        End Set
    End Property

    <XmlAttribute(AttributeName:="Encrypted")> _
    Public Property IsEncrypted() As Boolean
        Get
            Return encrypted
        End Get
        Set(ByVal value As Boolean)
            encrypted = value
        End Set
    End Property

    Public Property Ext() As String
        Get
            Return ext_Renamed
        End Get
        Set(ByVal value As String)
            ext_Renamed = value
        End Set
    End Property
    <XmlElement(ElementName:="OfflineUser")> _
    Public Property OfflineUser() As ArrayList(Of UserInfo)
        Get
            Return offlineUser_Renamed
        End Get
        Set(ByVal value As ArrayList(Of UserInfo))
            offlineUser_Renamed = value
        End Set
    End Property

    <XmlElement(ElementName:="OnlineUser")> _
    Public Property OnlineUser() As ArrayList(Of UserInfo)
        Get
            Return onlineUser_Renamed
        End Get
        Set(ByVal value As ArrayList(Of UserInfo))
            onlineUser_Renamed = value
        End Set
    End Property
    Public Property WindowID() As Guid
        Get
            Return windowID_Renamed
        End Get
        Set(ByVal value As Guid)
            windowID_Renamed = value
        End Set
    End Property
    Public Property OrganizationSys() As Integer
        Get
            Return organizationSys_Renamed
        End Get
        Set(ByVal value As Integer)
            organizationSys_Renamed = value
        End Set
    End Property

    Public Property FromContactSys() As Integer
        Get
            Return fromContactSys_Renamed
        End Get
        Set(ByVal value As Integer)
            fromContactSys_Renamed = value
        End Set
    End Property

    Public Property OrganizationName() As String
        Get
            Return organizationName_Renamed
        End Get
        Set(ByVal value As String)
            organizationName_Renamed = value
        End Set
    End Property
    ''' <summary>
    ''' Only this class sets RawMessage. Extract stores the frame that was received, and Generate
    ''' stores the string it produced. XmlIgnore keeps the value off the wire.
    ''' </summary>
    <XmlIgnore()> _
    Public Property RawMessage() As String
        Get
            Return rawMessage_Renamed
        End Get
        Protected Set(ByVal value As String)
            rawMessage_Renamed = value
        End Set
    End Property
    <XmlAttribute(AttributeName:="Type")> _
    Public Property ChatMessageType() As ChatMessageType
        Get
            Return chatMessageType_Renamed
        End Get
        Set(ByVal value As ChatMessageType)
            chatMessageType_Renamed = value
        End Set
    End Property
    ''' <summary>
    ''' Offset and TimeStamp are excluded from XML and carried as tick counts by TicksOffset and
    ''' STimeStamp.
    ''' </summary>
    <XmlIgnore()> _
    Public Property Offset() As TimeSpan
        Get
            Return offset_Renamed
        End Get
        Set(ByVal value As TimeSpan)
            offset_Renamed = value
        End Set
    End Property
    <XmlIgnore()> _
    Public Property TimeStamp() As DateTime
        Get
            Return timeStamp_Renamed
        End Get
        Set(ByVal value As DateTime)
            timeStamp_Renamed = value
        End Set
    End Property
    ''' <summary>
    ''' The value is a count of 100-nanosecond ticks. Reading it back builds a DateTime with Kind
    ''' Unspecified, so whether the time was local or UTC is not carried across.
    ''' </summary>
    <XmlAttribute(AttributeName:="STimeStamp")> _
    Public Property STimeStamp() As Long
        Get
            Return TimeStamp.Ticks
        End Get
        Set(ByVal value As Long)
            TimeStamp = New DateTime(value)
        End Set
    End Property
    ''' <summary>
    ''' Offset is carried as signed ticks. For example, an offset of -5 hours is -180000000000
    ''' ticks.
    ''' </summary>
    <XmlAttribute(AttributeName:="Offset")> _
    Public Property TicksOffset() As Long
        Get
            Return Offset.Ticks
        End Get
        Set(ByVal value As Long)
            Offset = New TimeSpan(value)
        End Set
    End Property

    ''' <summary>
    ''' Tag is caller-owned and never serialized; Clone copies it by reference.
    ''' </summary>
    <XmlIgnore()> _
    Public Property Tag() As Object
        Get
            Return tag_Renamed
        End Get
        Set(ByVal value As Object)
            tag_Renamed = value
        End Set
    End Property
    <XmlElement(ElementName:="AppName")> _
    Public Property ApplicationName() As String
        Get
            Return applicationName_Renamed
        End Get
        Set(ByVal value As String)
            applicationName_Renamed = value
        End Set
    End Property

    ''' <summary>
    ''' ChatVersion selects the wire format. A Major version below 2 gives version 1 text in
    ''' Generate and packs TAPI data into Message; 2 or higher gives XML and TapiAddressStatus.
    ''' Clear sets it to 1.0, so a message must be raised explicitly to get XML output. Clone,
    ''' Generate and Extract read it without a null check, so it must never be Nothing.
    ''' </summary>
    <XmlIgnore()> _
    Public Property ChatVersion() As Version
        Get
            Return chatVersion_Renamed
        End Get
        Set(ByVal value As Version)
            chatVersion_Renamed = value
        End Set
    End Property

    <XmlIgnore()> _
    Public Property ApplicationVersion() As Version
        Get
            Return applicationVersion_Renamed
        End Get
        Set(ByVal value As Version)
            applicationVersion_Renamed = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns an empty string when no version is set. The setter maps an empty or
    ''' Nothing value to 1.0 and parses any other value with the Version constructor, which throws
    ''' on text that is not a version. For example, "2.0" gives Major 2. If the ChatVer attribute is
    ''' missing, the setter is not called and the constructor's 1.0 stays in place.
    ''' </summary>
    <XmlAttribute(AttributeName:="ChatVer")> _
    Public Property ChatVersionString() As String
        Get
            If ChatVersion Is Nothing Then Return String.Empty
            Return ChatVersion.ToString
        End Get
        Set(ByVal value As String)
            If String.IsNullOrEmpty(value) Then
                ChatVersion = New Version(1, 0)
            Else
                ChatVersion = New Version(value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike ChatVersionString, an empty value here becomes Version 0.0 rather than 1.0.
    ''' </summary>
    <XmlElement(ElementName:="AppVer")> _
    Public Property ApplicationVersionString() As String
        Get
            If ApplicationVersion Is Nothing Then Return String.Empty
            Return ApplicationVersion.ToString
        End Get
        Set(ByVal value As String)
            ApplicationVersion = If(String.IsNullOrEmpty(value), New Version(), New Version(value))
        End Set
    End Property

    ''' <summary>
    ''' Create turns acknowledgement on for every type except Pong, and Extract turns it off for
    ''' every version 1 text frame.
    ''' </summary>
    <XmlAttribute(AttributeName:="AckEnabled")> _
    Public Property IsAckEnabled() As Boolean
        Get
            Return isAckEnabled_Renamed
        End Get
        Set(ByVal value As Boolean)
            isAckEnabled_Renamed = value
        End Set
    End Property
    Public Property FromFullName() As String
        Get
            Return fromFullName_Renamed
        End Get
        Set(ByVal value As String)
            fromFullName_Renamed = value
        End Set
    End Property

    ''' <summary>
    ''' FromUserName is written as FromUserNameSys. It is usually set through SetFromUserName, which
    ''' appends the numeric user id to the name.
    ''' </summary>
    <XmlElement(ElementName:="FromUserNameSys")>
    <DataMember()>
    Public Property FromUserName() As String
        Get
            Return fromUserName_Renamed
        End Get
        Set(ByVal value As String)
            fromUserName_Renamed = value
        End Set
    End Property

    ''' <summary>
    ''' Warning: using VB.NET overload capability would break backwards compatibility.
    ''' </summary>
    Public Sub SetFromUserName(ByVal userName As String, ByVal userSys As Integer?)
        ' The numeric id is appended directly after the name with no separator, and a missing or
        ' zero id leaves the name unchanged. For example, ("agent", 42) gives "agent42" and
        ' ("agent", 0) gives "agent". A Nothing name is formatted as an empty string.
        If Not userSys.HasValue OrElse userSys.Value = 0 Then
            fromUserName_Renamed = String.Format("{0}{1}", userName, String.Empty)
        Else
            fromUserName_Renamed = String.Format("{0}{1}", userName, userSys.Value.ToString)
        End If
    End Sub

    ''' <summary>
    ''' XmlSerializer writes each recipient as a repeated ToUserNameSys element.
    ''' </summary>
    <XmlElement(ElementName:="ToUserNameSys")> _
    Public Property ToUserName() As ArrayList(Of String)
        Get
            Return toUserName_Renamed
        End Get
        Set(ByVal value As ArrayList(Of String))
            toUserName_Renamed = value
        End Set
    End Property

    <XmlIgnore()> _
    Public ReadOnly Property ToUserNameStr() As String
        Get
            ' The recipients are joined with ToSeparator and no trailing separator is added. For
            ' example, {"a1", "b2"} gives "a1^b2", and an empty list gives an empty string.
            ' GenerateV1 writes this string into header field 6.
            Dim i As Integer = 0
            Dim sb As New StringBuilder()
            For Each str As String In toUserName_Renamed
                If i = 0 Then
                    sb.Append(str)
                Else
                    sb.Append(String.Format("{0}{1}", ToSeparator, str))
                End If
                i += 1
            Next
            Return sb.ToString()
        End Get
    End Property

    <XmlIgnore()> _
    Public ReadOnly Property OnlineUserToStr() As String
        Get
            ' Each user becomes "UserNameSys^ChatName^ContactSys", and the records are joined with
            ' SubToSeparator. For example, two users give "u1^Ann^5*%*u2^Bob^7". ExtractV1 reads
            ' this back by splitting on both separators and taking the items in groups of three.
            Dim str As String = String.Empty
            For Each user As UserInfo In onlineUser_Renamed
                If str <> String.Empty Then
                    str &= SubToSeparator
                End If
                str &= String.Format("{1}{0}{2}{0}{3}", ToSeparator, user.UserNameSys, user.GetChatName, user.ContactSys)
            Next
            Return str
        End Get
    End Property

    <XmlIgnore()> _
    Public ReadOnly Property OfflineUserToStr() As String
        Get
            ' This uses the same record layout as OnlineUserToStr, applied to the offline list;
            ' GenerateV1 writes it after OfflineSeparator.
            Dim str As String = String.Empty
            For Each user As UserInfo In offlineUser_Renamed
                If str <> String.Empty Then
                    str &= SubToSeparator
                End If
                str &= String.Format("{1}{0}{2}{0}{3}", ToSeparator, user.UserNameSys, user.GetChatName, user.ContactSys)
            Next
            Return str
        End Get
    End Property

    ''' <summary>
    ''' Message is excluded from XML. In XML frames the text travels through MessageUTF, which
    ''' XmlSerializer writes as base64 of the UTF-8 bytes, so any character survives the round trip.
    ''' </summary>
    <XmlIgnore()>
    <DataMember()>
    Public Property Message() As String
        Get
            Return message_Renamed
        End Get
        Set(ByVal value As String)
            message_Renamed = value
        End Set
    End Property


    ''' <summary>
    ''' MessageUTF is the UTF-8 byte view of Message, and Nothing maps to Nothing in both
    ''' directions.
    ''' </summary>
    Public Property MessageUTF() As Byte()
        Get
            If Me.Message IsNot Nothing Then
                Dim utf8 As Encoding = Encoding.UTF8
                Return utf8.GetBytes(Me.Message)
            End If
            Return Nothing
        End Get
        Set(ByVal value As Byte())
            Me.Message = If(value Is Nothing, Nothing, New String(Encoding.UTF8.GetChars(value)))
        End Set
    End Property

    ''' <summary>
    ''' TapiAddressStatus is used only when ChatVersion.Major is 2 or higher; version 1 messages
    ''' pack the same data into Message instead.
    ''' </summary>
    Public Property TapiAddressStatus() As AddressStatusChangedEventArgs
        Get
            Return tapiAddressStatus_Renamed
        End Get
        Set(ByVal value As AddressStatusChangedEventArgs)
            tapiAddressStatus_Renamed = value
        End Set
    End Property

    Protected Sub SetTAPIMessagesV1(ByVal msgs As ArrayList(Of String))
        ' The items are joined with TAPISeparator, and a Nothing item is written as empty so the
        ' field positions stay fixed. A Nothing or empty list gives an empty Message. For example,
        ' {"101", "StatusChanged", Nothing} gives "101#$#StatusChanged#$#".
        If msgs Is Nothing OrElse msgs.Count = 0 Then
            Message = String.Empty
        Else
            Dim i As Integer = 0
            Dim str As String
            For Each tmp As String In msgs
                If tmp Is Nothing Then str = String.Empty Else str = tmp
                If i = 0 Then
                    Message = str
                Else
                    Message = String.Format("{0}{1}{2}", Message, TAPISeparator, str)
                End If
                i += 1
            Next
        End If
    End Sub
    Public Sub SetTAPIMessages(ByVal data As AddressStatusChangedEventArgs)
        ' The branch depends on ChatVersion at the moment of the call, so the version must be set
        ' before this method runs. Version 1 writes six fields in a fixed order: extension, change
        ' type name, active, caller, remote party and call id. GetTAPIMessages reads them back by
        ' position.
        If ChatVersion.Major >= 2 Then
            TapiAddressStatus = data
        Else
            Dim msgs As New ArrayList(Of String)
            msgs.Add(Convert.ToString(data.Extension))
            msgs.Add(data.ChangeType.ToString)
            msgs.Add(data.IsActive.ToString)
            msgs.Add(data.IsCaller.ToString)
            msgs.Add(Convert.ToString(data.RemotePartyName))
            msgs.Add(data.CallId.ToString)
            SetTAPIMessagesV1(msgs)
        End If
    End Sub

    Public Function GetTAPIMessages() As AddressStatusChangedEventArgs
        ' For version 1 this rebuilds the event args from Message by position. Field 0 is the
        ' extension, field 1 is the change type matched by enum name (an unknown name leaves the
        ' default), fields 2 and 3 are booleans parsed by Convert.ToBoolean, and field 4 is the
        ' remote party. An empty Message gives args with default values. A non-empty Message with
        ' fewer than five fields fails on the index.
        If ChatVersion.Major >= 2 Then Return TapiAddressStatus
        Dim statusArgs As New AddressStatusChangedEventArgs
        Dim msgs As ArrayList(Of String) = GetTAPIMessagesV1()
        If msgs.Count > 0 Then
            statusArgs.Extension = msgs(0)
            Dim strType As String = msgs(1)
            If strType = "NoChange" Then
                statusArgs.ChangeType = AddressStatusChangeType.NoChange
            ElseIf strType = "StatusChanged" Then
                statusArgs.ChangeType = AddressStatusChangeType.StatusChanged
            ElseIf strType = "RemotePartyChanged" Then
                statusArgs.ChangeType = AddressStatusChangeType.RemotePartyChanged
            End If

            statusArgs.IsActive = Convert.ToBoolean(msgs(2))
            statusArgs.IsCaller = Convert.ToBoolean(msgs(3))
            statusArgs.RemotePartyName = msgs(4)
        End If
        Return statusArgs
    End Function
    Protected Function GetTAPIMessagesV1() As ArrayList(Of String)
        ' Message is split on TAPISeparator with empty parts kept, so each field keeps its
        ' position. For example, "101#$#StatusChanged#$#" gives three items, the last of them
        ' empty. An empty or Nothing Message gives an empty list.
        Dim result As New ArrayList(Of String)
        If Not String.IsNullOrEmpty(Message) Then
            Dim msgs() As String = Message.Split(New String() {TAPISeparator}, StringSplitOptions.None)
            For Each tmp As String In msgs
                result.Add(tmp)
            Next
        End If
        Return result
    End Function

    Public Sub New()
        ' Clear then sets the current time and version 1.0, so a new message is version 1 text
        ' unless ChatVersion is raised.
        HasHeaderAndFooter = True
        IsEncrypted = False
        Clear()
    End Sub

    ''' <summary>
    ''' Clear resets the type, times, sender, organization, text, recipients, window and Ext, and
    ''' sets ChatVersion back to 1.0. It leaves MessageID, the action, content type, fonts, presence
    ''' lists, flags, application info, TAPI data, Data and Tag unchanged, so a reused instance
    ''' keeps those values.
    ''' </summary>
    Public Sub Clear()
        chatMessageType_Renamed = EvtaRioServerWS.ChatMessageType.None
        offset_Renamed = TimeSpan.Zero
        timeStamp_Renamed = DateTime.Now
        fromContactSys_Renamed = 0
        ' The chained assignments give organizationSys zero. Below, they give the raw text,
        ' message and both sender names an empty string.
        organizationSys_Renamed = fromContactSys_Renamed
        organizationName_Renamed = String.Empty
        rawMessage_Renamed = organizationName_Renamed
        message_Renamed = rawMessage_Renamed
        fromUserName_Renamed = message_Renamed
        fromFullName_Renamed = fromUserName_Renamed
        toUserName_Renamed.Clear()
        windowID_Renamed = Guid.Empty
        ext_Renamed = String.Empty

        'Version 1.0 by default, for compatibility
        ChatVersion = New Version(1, 0)
    End Sub
    ''' <summary>
    ''' Extract parses a buffer that may hold several frames. Splitting on both tags with
    ''' RemoveEmptyEntries leaves the payloads between the tags, and any non-empty text between
    ''' frames becomes an entry of its own. For example,
    ''' "&lt;MSG_STRING&gt;A&lt;/MSG_STRING&gt;&lt;MSG_STRING&gt;B&lt;/MSG_STRING&gt;" yields "A"
    ''' and "B". Nothing or empty input returns an empty list. An exception from any frame
    ''' propagates, so no list is returned for that batch.
    ''' </summary>
    Public Shared Function Extract(ByVal rawMessages As String) As ArrayList(Of ChatMessage)
        Dim result As New ArrayList(Of ChatMessage)
        If Not String.IsNullOrEmpty(rawMessages) Then
            Dim messages() As String = rawMessages.Split(New String() {StartTag, EndTag}, StringSplitOptions.RemoveEmptyEntries)
            Dim encrypted As Boolean
            Dim compressed As Boolean
            Dim usingXml As Boolean
            Dim msg As ChatMessage
            Dim str As String
            Dim rawMsg As String
            Dim msInput As MemoryStream = Nothing
            Dim msCompress As MemoryStream = Nothing

            For Each aMessage As String In messages
                'Reset Vars
                encrypted = False
                compressed = encrypted
                usingXml = compressed
                ' The frame is rebuilt around its payload, so each message's RawMessage holds only
                ' its own frame even though the input was split.
                rawMsg = String.Format("{0}{1}{2}", StartTag, aMessage, EndTag)
                If aMessage.StartsWith(ModeXML) Then
                    usingXml = True
                    str = aMessage.Substring(ModeXML.Length)
                ElseIf aMessage.StartsWith(ModeXMLCompressed) Then
                    compressed = True
                    usingXml = compressed
                    str = aMessage.Substring(ModeXMLCompressed.Length)
                Else
                    str = aMessage
                End If

                ' The encryption marker is checked after the mode prefix has been removed. The
                ' decrypted text then takes the same XML or version 1 path as plain text. If
                ' decryption fails, the ciphertext is wrapped in the inner exception.
                If str.StartsWith(EncryptedTag) Then
                    encrypted = True
                    str = str.Substring(EncryptedTag.Length)
                    Try
                        str = enc.DecryptStr(str, False)
                    Catch ex As Exception
                        Throw New PException("Failed to decrypt chat message", New PException(str, ex))
                    End Try
                End If

                If usingXml Then
                    Try
                        ' Streams left from the previous frame are closed before new ones are
                        ' made. The Finally block closes them as well, and closing a MemoryStream
                        ' twice does no harm.
                        If msInput IsNot Nothing Then
                            msInput.Close()
                            msInput = Nothing
                        End If
                        If msCompress IsNot Nothing Then
                            msCompress.Close()
                            msCompress = Nothing
                        End If
                        If compressed Then
                            ' A compressed payload is base64-decoded and unzipped into msInput.
                            ' Decompress rewinds msInput to position 0, so the deserializer reads
                            ' from the start.
                            msCompress = New MemoryStream(Convert.FromBase64String(str))
                            msInput = New MemoryStream
                            Decompress(msCompress, msInput)
                        Else
                            msInput = New MemoryStream(Encoding.UTF8.GetBytes(str))
                        End If

                        ' Properties missing from the XML keep the values the constructor set, for
                        ' example ChatVersion 1.0 when there is no ChatVer attribute.
                        msg = DirectCast(generalSer.Deserialize(msInput), ChatMessage)
                    Catch ex As Exception
                        Throw New PException("Failed to parse chat message", New PException(rawMsg, ex))
                    Finally
                        If msInput IsNot Nothing Then msInput.Close()
                        If msCompress IsNot Nothing Then msCompress.Close()
                    End Try
                Else
                    ' These defaults are set before parsing version 1 text, and ExtractV1 may
                    ' replace ChatVersion with the value from header field 14.
                    msg = New ChatMessage()
                    msg.IsAckEnabled = False
                    msg.ChatVersion = New Version(1, 0)
                    ExtractV1(str, msg)
                End If

                'Compatibility with version 1 clients
                If msg.ChatVersion.Major < 2 Then
                    ' Version 1 senders send no action, so one is inferred here. A server message
                    ' that contains the accepted or refused text, in any case, becomes Accepted or
                    ' Refused. Failing those, a server message from an admin sender becomes
                    ' Broadcasting.
                    If msg.ChatMessageType = EvtaRioServerWS.ChatMessageType.Server Then
                        If msg.Message.ToLower.Contains(ConnectionAccepted.ToLower) Then
                            msg.ChatMessageAction = EvtaRioServerWS.ChatMessageAction.Accepted
                        ElseIf msg.Message.ToLower.Contains(ConnectionRefused.ToLower) Then
                            msg.ChatMessageAction = EvtaRioServerWS.ChatMessageAction.Refused
                        ElseIf msg.FromFullName = AdminMessage OrElse msg.FromFullName = ServerAdmin Then
                            msg.ChatMessageAction = EvtaRioServerWS.ChatMessageAction.Broadcasting
                        End If
                    End If
                    If Not String.IsNullOrEmpty(msg.Message) Then msg.ContentType = EvtaRioServerWS.ContectType.Text
                    ' A message from the AdminMessage sender that still has no action is read as a
                    ' recipient-offline notice. This check runs for every version 1 message type,
                    ' not only server messages.
                    If msg.FromFullName = AdminMessage AndAlso msg.ChatMessageAction = EvtaRioServerWS.ChatMessageAction.None Then
                        msg.ChatMessageAction = EvtaRioServerWS.ChatMessageAction.RecipientOffline
                    End If
                End If

                ' These two values are set last, so they describe the frame as it was received and
                ' override any IsEncrypted attribute read from the XML.
                msg.RawMessage = rawMsg
                msg.IsEncrypted = encrypted
                result.Add(msg)
            Next
        End If
        Return result
    End Function

    Protected Shared Sub ExtractV1(ByVal msg As String, ByRef chatMessage As ChatMessage)
        ' In version 1 text the header fields are separated by "|" and the message follows the
        ' first "<=>". The header is cut at that point and a "|" is appended so the last field is
        ' closed. The message text is taken raw, so it may contain "|" itself. When there is no
        ' "<=>", the last split value is the message; for example, "PING|" gives ["PING", ""] and
        ' an empty Message.
        Dim dataIndex As Integer = msg.IndexOf(MessageDataSeparator)
        Dim values() As String = If(dataIndex >= 0, msg.Substring(0, dataIndex) & MessageSeparator, msg).Split(New String() {MessageSeparator, MessageDataSeparator}, StringSplitOptions.None)
        If values.Length > 0 Then
            ' Field 0 is compared with enum names in upper case, matching how GenerateV1 writes
            ' it. An unknown name leaves the type None, as Clear set it.
            Dim strType As String = values(0).ToUpper
            If strType = EvtaRioServerWS.ChatMessageType.ConnectionRequest.ToString.ToUpper Then
                chatMessage.ChatMessageType = EvtaRioServerWS.ChatMessageType.ConnectionRequest
            ElseIf strType = EvtaRioServerWS.ChatMessageType.Message.ToString.ToUpper Then
                chatMessage.ChatMessageType = EvtaRioServerWS.ChatMessageType.Message
            ElseIf strType = EvtaRioServerWS.ChatMessageType.Ping.ToString.ToUpper Then
                chatMessage.ChatMessageType = EvtaRioServerWS.ChatMessageType.Ping
            ElseIf strType = EvtaRioServerWS.ChatMessageType.Pong.ToString.ToUpper Then
                chatMessage.ChatMessageType = EvtaRioServerWS.ChatMessageType.Pong
            ElseIf strType = EvtaRioServerWS.ChatMessageType.Server.ToString.ToUpper Then
                chatMessage.ChatMessageType = EvtaRioServerWS.ChatMessageType.Server
            ElseIf strType = EvtaRioServerWS.ChatMessageType.TAPI.ToString.ToUpper Then
                chatMessage.ChatMessageType = EvtaRioServerWS.ChatMessageType.TAPI
            End If
        End If
        If values.Length > 1 Then
            'Real message follows the data separator, or is in the last array element.
            chatMessage.Message = If(dataIndex >= 0, msg.Substring(dataIndex + MessageDataSeparator.Length), values(values.Length - 1))
        End If
        ' The message is stamped with the local receive time. Field 2 carries the sender's
        ' time-zone offset.
        If values.Length > 3 Then
            Try
                chatMessage.TimeStamp = DateTime.Now
            Catch ex As Exception
                DACommon.DALogReport.WriteLine(ex)
            End Try
            Try
                Dim offsetMinutes As Integer
                ' The offset is read as whole minutes first, the form GenerateV1 writes, and
                ' TimeSpan.Parse is the fallback. For example, "-300" gives -5 hours and
                ' "02:30:00" gives 2.5 hours. If both fail, the error is logged and the offset is
                ' zero.
                If Integer.TryParse(values(2), offsetMinutes) Then
                    chatMessage.Offset = New TimeSpan(0, offsetMinutes, 0)
                Else
                    chatMessage.Offset = TimeSpan.Parse(values(2))
                End If
            Catch ex As Exception
                DACommon.DALogReport.WriteLine(ex)
                chatMessage.Offset = TimeSpan.Zero
            End Try
        End If
        If values.Length > 5 Then
            ' The user name is used as sent, with no id appended. An empty contact field means 0,
            ' matching GenerateV1, which writes ids of zero or less as empty. A non-numeric value
            ' throws from Convert.ToInt32 and is not caught here.
            chatMessage.SetFromUserName(values(3), Nothing)
            chatMessage.FromFullName = values(4)
            If values(5) = String.Empty Then
                chatMessage.FromContactSys = 0
            Else
                chatMessage.FromContactSys = Convert.ToInt32(values(5))
            End If
        End If
        If values.Length > 6 Then
            ' Field 6 is split on ToSeparator and empty names are dropped. The names are appended
            ' to whatever the list already holds.
            Dim names() As String = values(6).Split(New String() {ToSeparator}, StringSplitOptions.RemoveEmptyEntries)
            For Each name As String In names
                If Not String.IsNullOrEmpty(name) Then
                    chatMessage.ToUserName.Add(name)
                End If
            Next
        End If
        If values.Length > 8 Then
            ' The organization id follows the same rule as the contact id: an empty field means 0.
            If values(7) = String.Empty Then
                chatMessage.OrganizationSys = 0
            Else
                chatMessage.OrganizationSys = Convert.ToInt32(values(7))
            End If
            chatMessage.OrganizationName = values(8)
        End If
        If values.Length > 12 Then
            ' Field 12 holds the window and presence block, located after its last
            ' ChatSessionSeparator. Splitting on OnlineSeparator and OfflineSeparator gives the
            ' window Guid, the online users and the offline users. Text that is not a Guid makes
            ' the Guid constructor throw.
            Dim index2 As Integer = values(12).LastIndexOf(ChatSessionSeparator)
            If index2 >= 0 Then
                Dim subValues() As String = values(12).Substring(index2 + ChatSessionSeparator.Length).Split(New String() {OnlineSeparator, OfflineSeparator}, StringSplitOptions.None)
                If subValues.Length >= 1 Then
                    chatMessage.WindowID = New Guid(subValues(0))
                End If
                If subValues.Length >= 2 Then
                    ' Records and fields are split alike, which gives a flat list read in groups
                    ' of three: name, chat name and contact id. For example, "u1^Ann^5*%*u2^Bob^7"
                    ' gives two users. An empty section gives a single empty item and no users,
                    ' and items left over after the last complete group are ignored.
                    Dim u() As String = subValues(1).Split(New String() {SubToSeparator, ToSeparator}, StringSplitOptions.None)
                    If u.Length >= 3 Then
                        For i As Integer = 0 To u.Length - 3 Step 3
                            chatMessage.OnlineUser.Add(UserInfo.Create(u(i), u(i + 1), Convert.ToInt32(u(i + 2))))
                        Next
                    End If
                End If
                If subValues.Length >= 3 Then
                    ' The offline section uses the same grouping of three as the online section.
                    Dim u() As String = subValues(2).Split(New String() {SubToSeparator, ToSeparator}, StringSplitOptions.None)
                    If u.Length >= 3 Then
                        For i As Integer = 0 To u.Length - 3 Step 3
                            chatMessage.OfflineUser.Add(UserInfo.Create(u(i), u(i + 1), Convert.ToInt32(u(i + 2))))
                        Next
                    End If
                End If
            End If
        End If
        If values.Length > 13 Then
            ' Field 13 carries Ext unchanged.
            chatMessage.Ext = values(13)
        End If
        ' The version in field 14 is read only when at least 16 values exist. A frame from
        ' GenerateV1 meets this because of the separators that close the header. Otherwise the
        ' message is treated as 1.0.
        If values.Length > 15 Then
            chatMessage.ChatVersionString = values(14)
        Else
            chatMessage.ChatVersion = New Version(1, 0)
        End If
    End Sub
    ''' <summary>
    ''' Extracts the messages from raw bytes read in the system's default encoding.
    ''' </summary>
    Public Shared Function Extract(ByVal rawMessages As Byte()) As ArrayList(Of ChatMessage)
        ' The bytes are read with Encoding.Default, the same encoding GenerateBytes writes, so
        ' both ends must agree on what that encoding is.
        Dim str As String = New String(Encoding.Default.GetChars(rawMessages))
        Return Extract(str)
    End Function
    ''' <summary>
    ''' Generates a SINGLE message into a raw message format.
    ''' </summary>
    Public Function Generate() As String
        Dim str As String = Nothing
        Dim modeStr As String
        ' A ConnectionRequest always goes out as version 1 text, as does any message whose
        ' ChatVersion Major is below 2; everything else becomes XML. An empty version 1 result is
        ' returned as is, without tags or a RawMessage.
        If Me.ChatMessageType = EvtaRioServerWS.ChatMessageType.ConnectionRequest OrElse ChatVersion.Major < 2 Then
            str = GenerateV1()
            If String.IsNullOrEmpty(str) Then Return str
            modeStr = String.Empty
        Else
            Dim bytes() As Byte
            Dim length As Integer
            Dim count As Integer

            Dim xsms As New MemoryStream
            Dim xsmc As MemoryStream = Nothing
            Dim xstring As String = Nothing

            Try
                ' Each type is written through its own wrapper class and serializer. A type with
                ' no case here writes nothing, which leaves str as Nothing and the frame holding
                ' only the mode prefix.
                Select Case ChatMessageType
                    Case EvtaRioServerWS.ChatMessageType.Message
                        messageSer.Serialize(xsms, New XChatMsgMessage(Me))
                    Case EvtaRioServerWS.ChatMessageType.Server
                        serverSer.Serialize(xsms, New XChatMsgServer(Me))
                    Case EvtaRioServerWS.ChatMessageType.Pong, EvtaRioServerWS.ChatMessageType.Ping
                        pingPongSer.Serialize(xsms, New XChatMsg(Me))
                    Case EvtaRioServerWS.ChatMessageType.ConnectionRequestInfo, EvtaRioServerWS.ChatMessageType.ConnectionRequest
                        connectionRequestSer.Serialize(xsms, New XChatMsgConnectionRequest(Me))
                    Case EvtaRioServerWS.ChatMessageType.TAPI
                        tapiSer.Serialize(xsms, New XChatMsgTAPI(Me))
                    Case EvtaRioServerWS.ChatMessageType.MetaData
                        metaDataSer.Serialize(xsms, New XChatMsgMetaData(Me))
                End Select
                modeStr = ModeXML
                ' The whole serialized buffer is read back as UTF-8 text, and the plain XML text
                ' is kept as the default payload.
                If xsms IsNot Nothing AndAlso xsms.CanRead AndAlso xsms.Length > 0 Then
                    xsms.Position = 0
                    ReDim bytes(CInt(xsms.Length - 1L))
                    count = xsms.Read(bytes, 0, CInt(xsms.Length))
                    xstring = New String(Encoding.UTF8.GetChars(bytes, 0, count))
                    ' Compression is tried only when the XML is longer than 4096 bytes, and it is
                    ' kept only when the base64 of the zip is shorter than the plain text. For
                    ' example, 10,000 bytes of XML that zip to 2,000 bytes give 2,668 base64
                    ' characters, so ModeXMLCompressed is used. A 5,000-byte payload that zips to
                    ' 4,000 bytes gives 5,336 characters and stays plain.
                    If bytes.Length > 4096 Then
                        ' Reading the buffer moved its position to the end, so it is rewound here;
                        ' Compress also rewinds its input itself.
                        xsms.Position = 0
                        xsmc = New MemoryStream
                        Compress(xsms, xsmc)
                        Dim buf(CInt(xsmc.Length - 1L)) As Byte
                        xsmc.Position = 0
                        length = xsmc.Read(buf, 0, CInt(Fix(xsmc.Length)))
                        Dim tmp As String = Convert.ToBase64String(buf, 0, length)
                        If tmp.Length < xstring.Length Then
                            modeStr = ModeXMLCompressed
                            xstring = tmp
                        End If
                    End If
                End If
                str = xstring
            Finally
                If xsms IsNot Nothing Then xsms.Close()
                If xsmc IsNot Nothing Then xsmc.Close()
            End Try
        End If
        ' Encryption covers only the payload after the mode prefix. The frame is laid out as
        ' StartTag, mode, EncryptedTag, ciphertext, EndTag, which is the order Extract undoes.
        If Not enc Is Nothing AndAlso IsEncrypted Then
            str = String.Format("{0}{1}{2}{3}{4}", StartTag, modeStr, EncryptedTag, enc.EncryptStr(str, False), EndTag)
        Else
            str = String.Format("{0}{1}{2}{3}", StartTag, modeStr, str, EndTag)
        End If

        ' RawMessage records the exact frame that Generate returns.
        RawMessage = str
        Return str

    End Function

    Protected Function GenerateV1() As String
        Dim result As String = Nothing
        Dim orgSys As String
        ' Ids of zero or less are written as empty fields, and ExtractV1 reads empty fields back
        ' as 0. For example, an organizationSys of -1 is written as "" and read back as 0.
        If organizationSys_Renamed <= 0 Then orgSys = String.Empty Else orgSys = Convert.ToString(organizationSys_Renamed)
        Dim contactSys As String
        If fromContactSys_Renamed <= 0 Then contactSys = String.Empty Else contactSys = Convert.ToString(fromContactSys_Renamed)
        Dim onlineOfflineInfo As String = Nothing

        Select Case chatMessageType_Renamed
            Case EvtaRioServerWS.ChatMessageType.Message, EvtaRioServerWS.ChatMessageType.Server, EvtaRioServerWS.ChatMessageType.TAPI
                ' The window and presence block is appended into header field 12 only when the
                ' message is tied to a window.
                If WindowID <> Guid.Empty Then
                    'Backward compatibility with version 1 clients
                    onlineOfflineInfo = String.Format("{0}{1}{2}{3}{4}{5}", ChatSessionSeparator, windowID_Renamed.ToString, OnlineSeparator, OnlineUserToStr, OfflineSeparator, OfflineUserToStr)
                End If
                ' The header is written as type, current local time, the shared client time-zone
                ' offset in minutes, sender user name, full name, contact id, recipients,
                ' organization id and name, then three empty fields, the presence block, Ext and
                ' version. A separator closes the header, followed by "<=>" and the message text.
                ' The time and offset are taken at generation time rather than from TimeStamp and
                ' Offset.
                result = String.Format("{1}{0}{2}{0}{3}{0}{4}{0}{5}{0}{6}{0}{7}{0}{8}{0}{9}{0}{10}{0}{11}{0}{12}{0}{13}{0}{14}{0}{15}{0}{16}{17}", MessageSeparator, chatMessageType_Renamed.ToString.ToUpper, Date.Now.ToString, CommonDataAccess.ClientTimeZoneOffsetShared.TotalMinutes.ToString, fromUserName_Renamed, fromFullName_Renamed, contactSys, ToUserNameStr, orgSys, organizationName_Renamed, String.Empty, String.Empty, String.Empty, onlineOfflineInfo, Ext, ChatVersionString, MessageDataSeparator, message_Renamed)
            Case EvtaRioServerWS.ChatMessageType.ConnectionRequest
                result = String.Format("{0}{1}{2}{1}{3}{1}{4}{1}{5}{1}{6}{1}{1}{7}{1}{8}{1}{1}{1}{1}{9}{1}{10}{1}{11}{12}", EvtaRioServerWS.ChatMessageType.ConnectionRequest.ToString.ToUpper, MessageSeparator, Date.Now.ToString, CommonDataAccess.ClientTimeZoneOffsetShared.TotalMinutes.ToString, fromUserName_Renamed, fromFullName_Renamed, contactSys, orgSys, organizationName_Renamed, Ext, ChatVersionString, MessageDataSeparator, message_Renamed)
            Case EvtaRioServerWS.ChatMessageType.Ping, EvtaRioServerWS.ChatMessageType.Pong
                ' Ping and Pong carry only the type and one separator; ExtractV1 reads that as a
                ' message with empty text.
                result = String.Format("{0}{1}", chatMessageType_Renamed.ToString.ToUpper, MessageSeparator)
            Case Else
                ' Any other type produces an empty string, which Generate returns without framing.
                result = String.Empty
        End Select
        Return result
    End Function
    Public Function GenerateBytes() As Byte()
        ' The frame is encoded with Encoding.Default, which matches Extract(Byte()).
        Return Encoding.Default.GetBytes(Generate())
    End Function
    ''' <summary>
    ''' Creates a valid Chat Message
    ''' </summary>
    Public Shared Function Create(ByVal type As ChatMessageType, ByVal fromUserSys As Integer?, ByVal fromContactSys As Integer, ByVal fromFullName As String, ByVal fromUserName As String, ByVal message As String) As ChatMessage
        ' Create gives each message a new MessageID, turns acknowledgement on for every type
        ' except Pong, and marks the content as text only when a message is supplied. ChatVersion
        ' stays at 1.0, so the result is generated as version 1 text unless the version is raised.
        ' For example, ("agent", 42) as the sender gives FromUserName "agent42".
        Dim m As New ChatMessage()
        m.ChatMessageType = type
        m.FromFullName = fromFullName
        m.SetFromUserName(fromUserName, fromUserSys)
        m.FromContactSys = fromContactSys
        m.Message = message
        m.MessageID = Guid.NewGuid()
        m.IsAckEnabled = Not (m.ChatMessageType = EvtaRioServerWS.ChatMessageType.Pong)
        m.TimeStamp = DateTime.Now

        If Not String.IsNullOrEmpty(message) Then
            m.ContentType = ContectType.Text
        End If

        Return m
    End Function

    Public Shared Function Create(ByVal type As ChatMessageType, ByVal fromUserSys As Integer?, ByVal fromContactSys As Integer, ByVal fromFullName As String, ByVal fromUserName As String) As ChatMessage
        ' This overload creates a message of the given type and sender with an empty text, so
        ' ContentType is left unset.
        Return Create(type, fromUserSys, fromContactSys, fromFullName, fromUserName, String.Empty)
    End Function

    Public Shared Function Create(ByVal type As ChatMessageType) As ChatMessage
        ' This overload creates a message with no sender id, contact 0, empty names and empty
        ' text.
        Return Create(type, Nothing, 0, String.Empty, String.Empty, String.Empty)
    End Function

    Public Shared Sub Compress(ByVal inStream As Stream, ByVal outStream As Stream)
        ' The whole input, from position 0, is written as a single zip entry at compression level
        ' 9. The loop also writes a final zero-length chunk. Setting IsStreamOwner to False before
        ' Close keeps outStream open so the caller can read it, and outStream is rewound at the
        ' end.
        Using zipStream As New ZipOutputStream(outStream)
            zipStream.SetLevel(9)
            Dim buffer(4095) As Byte
            Dim entry As New ZipEntry("compress")
            entry.DateTime = DateTime.Now

            zipStream.PutNextEntry(entry)
            Dim count As Integer
            inStream.Position = 0
            Do
                count = inStream.Read(buffer, 0, buffer.Length)
                zipStream.Write(buffer, 0, count)
            Loop While (count > 0)
            zipStream.Finish()
            zipStream.IsStreamOwner = False
            zipStream.Close()
        End Using
        outStream.Position = 0
    End Sub

    Public Shared Sub Decompress(ByVal inStream As Stream, ByVal outStream As Stream)
        ' The data of every entry is appended to outStream in order, in 2048-byte reads, and
        ' outStream is rewound at the end so it can be read from the start.
        Using zipStream As New ZipInputStream(inStream)
            Dim entry As ZipEntry = zipStream.GetNextEntry
            While Not entry Is Nothing
                Dim count As Integer = 2048
                Dim buffer(count - 1) As Byte
                Do While count > 0
                    count = zipStream.Read(buffer, 0, buffer.Length)
                    If count > 0 Then
                        outStream.Write(buffer, 0, count)
                    End If
                Loop
                entry = zipStream.GetNextEntry
            End While
        End Using
        outStream.Position = 0
    End Sub

    Public Function Clone() As Object Implements ICloneable.Clone
        ' Clone builds a new message and sets each property from this one, reading ChatVersion
        ' without a null check. The user and recipient lists go into new ArrayList objects built
        ' from the originals, and those lists hold the same UserInfo items. Data and Tag are
        ' shared by reference. TapiAddressStatus is rebuilt from its fields only when it is set.
        Dim instance As New ChatMessage()
        instance.ApplicationName = If(Me.ApplicationName Is Nothing, Nothing, Me.ApplicationName.Substring(0))
        instance.ApplicationVersion = If(Me.ApplicationVersion Is Nothing, Nothing, New Version(Me.ApplicationVersion.ToString()))
        instance.ChatFontColor = Color.FromArgb(Me.ChatFontColor.ToArgb())
        instance.ChatFontName = If(Me.ChatFontName Is Nothing, Nothing, Me.ChatFontName.Substring(0))
        instance.ChatFontSize = Me.ChatFontSize
        instance.ChatFontStyle = Me.ChatFontStyle
        instance.ChatMessageAction = Me.ChatMessageAction
        instance.ChatMessageType = Me.ChatMessageType
        instance.ChatVersion = New Version(Me.ChatVersion.ToString())
        instance.ContentType = Me.ContentType
        instance.Data = Me.Data
        instance.Ext = If(Me.Ext Is Nothing, Nothing, Me.Ext.Substring(0))
        instance.FromContactSys = Me.FromContactSys
        instance.FromFullName = If(Me.FromFullName Is Nothing, Nothing, Me.FromFullName.Substring(0))

        instance.FromUserName = If(Me.FromUserName Is Nothing, Nothing, Me.FromUserName.Substring(0))
        instance.HasHeaderAndFooter = Me.HasHeaderAndFooter
        instance.IsAckEnabled = Me.IsAckEnabled
        instance.IsEncrypted = Me.IsEncrypted
        instance.Message = If(Me.Message Is Nothing, Nothing, Me.Message.Substring(0))
        instance.MessageID = New Guid(Me.MessageID.ToByteArray())
        instance.OfflineUser = If(Me.OfflineUser Is Nothing, Nothing, New ArrayList(Of UserInfo)(Me.OfflineUser))
        instance.Offset = New TimeSpan(Me.Offset.Ticks)
        instance.OnlineUser = If(Me.OnlineUser Is Nothing, Nothing, New ArrayList(Of UserInfo)(Me.OnlineUser))
        instance.OrganizationName = If(Me.OrganizationName Is Nothing, Nothing, Me.OrganizationName.Substring(0))
        instance.OrganizationSys = Me.OrganizationSys
        instance.RawMessage = If(Me.RawMessage Is Nothing, Nothing, Me.RawMessage.Substring(0))
        instance.Tag = Me.Tag
        If Me.TapiAddressStatus IsNot Nothing Then
            instance.TapiAddressStatus = New AddressStatusChangedEventArgs(Me.TapiAddressStatus.CallId, Me.TapiAddressStatus.Extension, Me.TapiAddressStatus.ChangeType, Me.TapiAddressStatus.IsActive, Me.TapiAddressStatus.IsCaller, Me.TapiAddressStatus.RemotePartyName)
        End If

        instance.TimeStamp = New DateTime(Me.TimeStamp.Ticks)
        instance.ToUserName = If(Me.ToUserName Is Nothing, Nothing, New ArrayList(Of String)(Me.ToUserName))
        instance.WindowID = New Guid(Me.WindowID.ToByteArray())
        Return instance
    End Function

    Public Function Clone2Msg() As ChatMessage
        ' Clone2Msg returns Clone with its result already typed as a ChatMessage.
        Return DirectCast(Clone(), ChatMessage)
    End Function

End Class
