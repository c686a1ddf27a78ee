' Declares the duplex WCF contract for controlling a chat service. Every operation except
' IsChatServiceRunning is one-way, so results such as the online-user list come back later through
' IChatServiceCallback rather than as return values. The callbacks batch their data in lists
' rather than sending one call per item.
Imports System
Imports System.Collections.Generic
Imports WSCommon
Imports System.ServiceModel

<ServiceContract(CallbackContract:=GetType(IChatServiceCallback), Namespace:="http://www.sytaria.com")> _
Public Interface IChatService
    Inherits IWSRun
    Inherits IRegisterCallback

    <OperationContract(isOneWay:=True)> _
    Sub RefreshChatSettings()

    <OperationContract(isOneWay:=True)> _
    Sub SendMessage(ByVal rawMessages As String)

    ''' <summary>
    ''' toSocketID picks the target connections by their Guid socket IDs.
    ''' </summary>
    <OperationContract(isOneWay:=True)> _
    Sub BroadcastMessage(ByVal message As String, ByVal toSocketID As List(Of Guid))

    <OperationContract(isOneWay:=True)> _
    Sub DisconnectUser(ByVal socketIDList As List(Of Guid))

    <OperationContract(isOneWay:=True)> _
    Sub VerifyOnlineUser(ByVal socketIDList As List(Of Guid))

    <OperationContract(isOneWay:=True)> _
    Sub BlockUser(ByVal socketID As Guid, ByVal isBlocked As Boolean)

    <OperationContract(isOneWay:=True)> _
    Sub GetOnlineUsers()

    ''' <summary>
    ''' The only request-reply operation here, so it is the one a caller can wait on for a direct
    ''' answer.
    ''' </summary>
    <OperationContract()> _
    Function IsChatServiceRunning() As Boolean

End Interface

Public Interface IChatServiceCallback

    <OperationContract(isOneWay:=True)> _
    Sub IsRunningChanged(ByVal status As Boolean)

    <OperationContract(isOneWay:=True)> _
    Sub InfoMessage(ByVal msg As List(Of String))

    ''' <summary>
    ''' val and argb are read as parallel lists: each status text pairs with the integer colour at
    ''' the same index.
    ''' </summary>
    <OperationContract(isOneWay:=True)> _
    Sub StatusAdded(ByVal val As List(Of String), ByVal argb As List(Of Integer))

    <OperationContract(isOneWay:=True)> _
    Sub MessageSent(ByVal msg As List(Of ChatMessage), ByVal rawMessage As List(Of String), ByVal toUserNameStr As List(Of String))

    ''' <summary>
    ''' isOnline and user are parallel: each flag tells whether the session at the same index came
    ''' online or went offline.
    ''' </summary>
    <OperationContract(isOneWay:=True)> _
    Sub UserChanged(ByVal isOnline As List(Of Boolean), ByVal user As List(Of UserChatSession))

    <OperationContract(isOneWay:=True)> _
    Sub GetOnlineUsersResult(ByVal part As Integer, ByVal users As List(Of UserChatSession))

    <OperationContract(isOneWay:=True)> _
    Sub OfflineUser(ByVal socketIDList As List(Of Guid))

End Interface
