' Classifies chat traffic, such as user messages, server notices, ping and pong exchanges,
' connection requests and metadata, as a WCF data contract.
Imports System
Imports System.ServiceModel
Imports System.Runtime.Serialization

<DataContract(Namespace:="http://www.sytaria.com")> _
Public Enum ChatMessageType

    ''' <summary>
    ''' The zero default, used when no type has been assigned.
    ''' </summary>
    <EnumMember()> _
    None

    <EnumMember()> _
    Message

    <EnumMember()> _
    Server

    <EnumMember()> _
    Ping

    <EnumMember()> _
    Pong

    <EnumMember()> _
    ConnectionRequest

    <EnumMember()> _
    TAPI

    <EnumMember()> _
    MetaData

    <EnumMember()> _
    ConnectionRequestInfo

End Enum
