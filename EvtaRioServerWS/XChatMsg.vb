' Gives XmlSerializer several views over one ChatMessage. Every class uses the root ChatMsg in
' namespace EBChat, but each exposes a different set of fields as attributes or elements, so the
' class chosen decides what is written or read. The classes hold no data of their own: each
' property reads or writes through to msg, so deserializing into a view fills the ChatMessage
' behind it. XChatMsgCommon adds version, timestamp, acknowledgement and sender fields to the
' base, and the remaining subclasses build on it for specific message kinds.
Imports System.Xml.Serialization
Imports System.Drawing
Imports HelperLibrary
Imports RenriVio

<XmlRoot(Namespace:="EBChat", IsNullable:=True, ElementName:="ChatMsg", DataType:="ChatMsg")> _
Public Class XChatMsg
    ''' <summary>
    ''' The parameterless constructor assigns a new ChatMessage, and every property dereferences it, so it
    ''' must be assigned before any property is read or set.
    ''' </summary>
    Protected msg As ChatMessage

    ''' <summary>
    ''' XmlSerializer needs this public parameterless constructor to create the object before it
    ''' sets attributes and elements.
    ''' </summary>
    Public Sub New()
        msg = New ChatMessage()
    End Sub

    ''' <summary>
    ''' MyClass.New runs this class's own parameterless constructor, and the ChatMessage it creates
    ''' is then replaced by the argument; passing Nothing leaves msg Nothing, so every property
    ''' throws NullReferenceException.
    ''' </summary>
    Public Sub New(ByVal msg As ChatMessage)
        MyClass.New()
        Me.msg = msg
    End Sub

    ''' <summary>
    ''' AttributeName sets the name used in the XML, so renaming the property leaves the XML
    ''' unchanged, but changing AttributeName breaks matching with existing messages.
    ''' </summary>
    <XmlAttribute(AttributeName:="Type")> _
    Public Property ChatMessageType() As ChatMessageType
        Get
            Return msg.ChatMessageType
        End Get
        Set(ByVal value As ChatMessageType)
            msg.ChatMessageType = value
        End Set
    End Property

    <XmlAttribute(AttributeName:="Encrypted")> _
    Public Property IsEncrypted() As Boolean
        Get
            Return msg.IsEncrypted
        End Get
        Set(ByVal value As Boolean)
            msg.IsEncrypted = value
        End Set
    End Property

    <XmlAttribute(AttributeName:="MsgID")> _
    Public Property MessageID() As Guid
        Get
            Return msg.MessageID
        End Get
        Set(ByVal value As Guid)
            msg.MessageID = value
        End Set
    End Property
End Class

''' <summary>
''' Every view below inherits these fields, so they appear in all subclass XML alongside each
''' subclass's own fields.
''' </summary>
<XmlRoot(Namespace:="EBChat", IsNullable:=True, ElementName:="ChatMsg", DataType:="ChatMsg")> _
Public Class XChatMsgCommon
    Inherits XChatMsg

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal msg As ChatMessage)
        MyBase.New(msg)
    End Sub

    <XmlAttribute(AttributeName:="ChatVer")> _
    Public Property ChatVersionString() As String
        Get
            Return msg.ChatVersionString
        End Get
        Set(ByVal value As String)
            msg.ChatVersionString = value
        End Set
    End Property

    <XmlAttribute(AttributeName:="STimeStamp")> _
    Public Property STimeStamp() As Long
        Get
            Return msg.STimeStamp
        End Get
        Set(ByVal value As Long)
            msg.STimeStamp = value
        End Set
    End Property

    <XmlAttribute(AttributeName:="AckEnabled")> _
    Public Property IsAckEnabled() As Boolean
        Get
            Return msg.IsAckEnabled
        End Get
        Set(ByVal value As Boolean)
            msg.IsAckEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' Written as the element FromUserNameSys, not FromUserName.
    ''' </summary>
    <XmlElement(ElementName:="FromUserNameSys")> _
    Public Property FromUserName() As String
        Get
            Return msg.FromUserName
        End Get
        Set(ByVal value As String)
            msg.FromUserName = value
        End Set
    End Property

    ''' <summary>
    ''' With no Xml attribute, XmlSerializer writes this as an element named after the property;
    ''' FromFullName works the same way.
    ''' </summary>
    Public Property FromContactSys() As Integer
        Get
            Return msg.FromContactSys
        End Get
        Set(ByVal value As Integer)
            msg.FromContactSys = value
        End Set
    End Property

    Public Property FromFullName() As String
        Get
            Return msg.FromFullName
        End Get
        Set(ByVal value As String)
            msg.FromFullName = value
        End Set
    End Property

    <XmlElement(ElementName:="Action")> _
    Public Property ChatMessageAction() As ChatMessageAction
        Get
            Return msg.ChatMessageAction
        End Get
        Set(ByVal value As ChatMessageAction)
            msg.ChatMessageAction = value
        End Set
    End Property
End Class

''' <summary>
''' Shares ToUserName and WindowID with XChatMsgMessage under the same XML names, but leaves out the
''' body, content and font fields.
''' </summary>
<XmlRoot(Namespace:="EBChat", IsNullable:=True, ElementName:="ChatMsg", DataType:="ChatMsg")> _
Public Class XChatMsgMetaData
    Inherits XChatMsgCommon

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal msg As ChatMessage)
        MyBase.New(msg)
    End Sub

    <XmlElement(ElementName:="ToUserNameSys")> _
    Public Property ToUserName() As ArrayList(Of String)
        Get
            Return msg.ToUserName
        End Get
        Set(ByVal value As ArrayList(Of String))
            msg.ToUserName = value
        End Set
    End Property

    Public Property WindowID() As Guid
        Get
            Return msg.WindowID
        End Get
        Set(ByVal value As Guid)
            msg.WindowID = value
        End Set
    End Property
End Class

''' <summary>
''' The AppName and AppVer element names match those in XChatMsgConnectionRequest, so both views map
''' these fields the same way.
''' </summary>
<XmlRoot(Namespace:="EBChat", IsNullable:=True, ElementName:="ChatMsg", DataType:="ChatMsg")> _
Public Class XChatMsgServer
    Inherits XChatMsgCommon

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal msg As ChatMessage)
        MyBase.New(msg)
    End Sub

    ''' <summary>
    ''' XmlSerializer writes a Byte array as base64 text inside a MessageUTF element.
    ''' </summary>
    Public Property MessageUTF() As Byte()
        Get
            Return msg.MessageUTF
        End Get
        Set(ByVal value As Byte())
            msg.MessageUTF = value
        End Set
    End Property

    Public Property ContentType() As ContectType
        Get
            Return msg.ContentType
        End Get
        Set(ByVal value As ContectType)
            msg.ContentType = value
        End Set
    End Property

    <XmlElement(ElementName:="AppName")> _
    Public Property ApplicationName() As String
        Get
            Return msg.ApplicationName
        End Get
        Set(ByVal value As String)
            msg.ApplicationName = value
        End Set
    End Property

    <XmlElement(ElementName:="AppVer")> _
    Public Property ApplicationVersionString() As String
        Get
            Return msg.ApplicationVersionString
        End Get
        Set(ByVal value As String)
            msg.ApplicationVersionString = value
        End Set
    End Property
End Class

<XmlRoot(Namespace:="EBChat", ElementName:="ChatMsg", DataType:="ChatMsg", IsNullable:=True)> _
Public Class XChatMsgConnectionRequest
    Inherits XChatMsgCommon

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal msg As ChatMessage)
        MyBase.New(msg)
    End Sub

    Public Property Ext() As String
        Get
            Return msg.Ext
        End Get
        Set(ByVal value As String)
            msg.Ext = value
        End Set
    End Property

    Public Property OrganizationSys() As Integer
        Get
            Return msg.OrganizationSys
        End Get
        Set(ByVal value As Integer)
            msg.OrganizationSys = value
        End Set
    End Property

    Public Property OrganizationName() As String
        Get
            Return msg.OrganizationName
        End Get
        Set(ByVal value As String)
            msg.OrganizationName = value
        End Set
    End Property

    ''' <summary>
    ''' The TimeSpan travels as its tick count: an offset of one hour is written as
    ''' Offset="36000000000" and rebuilt by New TimeSpan on read.
    ''' </summary>
    <XmlAttribute(AttributeName:="Offset")> _
    Public Property TicksOffset() As Long
        Get
            Return msg.Offset.Ticks
        End Get
        Set(ByVal value As Long)
            msg.Offset = New TimeSpan(value)
        End Set
    End Property

    <XmlElement(ElementName:="AppName")> _
    Public Property ApplicationName() As String
        Get
            Return msg.ApplicationName
        End Get
        Set(ByVal value As String)
            msg.ApplicationName = value
        End Set
    End Property

    <XmlElement(ElementName:="AppVer")> _
    Public Property ApplicationVersionString() As String
        Get
            Return msg.ApplicationVersionString
        End Get
        Set(ByVal value As String)
            msg.ApplicationVersionString = value
        End Set
    End Property
End Class

<XmlRoot(Namespace:="EBChat", ElementName:="ChatMsg", DataType:="ChatMsg", IsNullable:=True)> _
Public Class XChatMsgMessage
    Inherits XChatMsgCommon

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Unlike the other subclasses, this assigns msg itself after the parameterless chain; the
    ''' result is the same.
    ''' </summary>
    Public Sub New(ByVal msg As ChatMessage)
        MyBase.New()
        Me.msg = msg
    End Sub

    <XmlAttribute(AttributeName:="FontName")> _
    Public Property ChatFontName() As String
        Get
            Return msg.ChatFontName
        End Get
        Set(ByVal Value As String)
            msg.ChatFontName = Value
        End Set
    End Property

    ''' <summary>
    ''' FontStyle is a flags enum, so XmlSerializer writes combined values as space-separated names,
    ''' for example "Bold Italic".
    ''' </summary>
    <XmlAttribute(AttributeName:="FontStyle")> _
    Public Property ChatFontStyle() As FontStyle
        Get
            Return msg.ChatFontStyle
        End Get
        Set(ByVal Value As FontStyle)
            msg.ChatFontStyle = Value
        End Set
    End Property

    ''' <summary>
    ''' The colour travels as one ARGB Int32: opaque red (A 255, R 255, G 0, B 0) is &amp;HFFFF0000,
    ''' written as -65536. FromArgb rebuilds the same channels but not a named colour.
    ''' </summary>
    <XmlAttribute(AttributeName:="FontColor")> _
    Public Property ChatFontColorARGB() As Integer
        Get
            Return msg.ChatFontColor.ToArgb
        End Get
        Set(ByVal Value As Integer)
            msg.ChatFontColor = Color.FromArgb(Value)
        End Set
    End Property

    <XmlAttribute(AttributeName:="FontSize")> _
    Public Property ChatFontSize() As Single
        Get
            Return msg.ChatFontSize
        End Get
        Set(ByVal Value As Single)
            msg.ChatFontSize = Value
        End Set
    End Property

    <XmlElement(ElementName:="OfflineUser")> _
    Public Property OfflineUser() As ArrayList(Of UserInfo)
        Get
            Return msg.OfflineUser
        End Get
        Set(ByVal Value As ArrayList(Of UserInfo))
            msg.OfflineUser = Value
        End Set
    End Property

    <XmlElement(ElementName:="OnlineUser")> _
    Public Property OnlineUser() As ArrayList(Of UserInfo)
        Get
            Return msg.OnlineUser
        End Get
        Set(ByVal Value As ArrayList(Of UserInfo))
            msg.OnlineUser = Value
        End Set
    End Property

    Public Property WindowID() As Guid
        Get
            Return msg.WindowID
        End Get
        Set(ByVal Value As Guid)
            msg.WindowID = Value
        End Set
    End Property

    <XmlElement(ElementName:="ToUserNameSys")> _
    Public Property ToUserName() As ArrayList(Of String)
        Get
            Return msg.ToUserName
        End Get
        Set(ByVal value As ArrayList(Of String))
            msg.ToUserName = value
        End Set
    End Property

    Public Property ContentType() As ContectType
        Get
            Return msg.ContentType
        End Get
        Set(ByVal Value As ContectType)
            msg.ContentType = Value
        End Set
    End Property

    Public Property MessageUTF() As Byte()
        Get
            Return msg.MessageUTF
        End Get
        Set(ByVal Value As Byte())
            msg.MessageUTF = Value
        End Set
    End Property

    ''' <summary>
    ''' XmlSerializer can only write an Object value whose runtime type it knows, such as a string
    ''' or primitive; other types make serialization fail.
    ''' </summary>
    Public Property Data() As Object
        Get
            Return msg.Data
        End Get
        Set(ByVal Value As Object)
            msg.Data = Value
        End Set
    End Property
End Class

''' <summary>
''' Adds only the TAPI address status to the common fields.
''' </summary>
<XmlRoot(Namespace:="EBChat", ElementName:="ChatMsg", DataType:="ChatMsg", IsNullable:=True)> _
Public Class XChatMsgTAPI
    Inherits XChatMsgCommon

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal msg As ChatMessage)
        MyBase.New(msg)
    End Sub

    ''' <summary>
    ''' Serialized as an element named after the property; its XML content comes from the public
    ''' read/write members of AddressStatusChangedEventArgs.
    ''' </summary>
    Public Property TapiAddressStatus() As GlobalTAPI.AddressStatusChangedEventArgs
        Get
            Return msg.TapiAddressStatus
        End Get
        Set(ByVal value As GlobalTAPI.AddressStatusChangedEventArgs)
            msg.TapiAddressStatus = value
        End Set
    End Property
End Class
