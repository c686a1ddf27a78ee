' Declares a duplex WCF contract for running a manual directory synchronization. A client passes a
' template, starts or stops the run, and can query whether it is running. Status text, running
' state, progress, per-user results and logs come back through the callback interface.
Imports System
Imports System.Collections.Generic
Imports WSCommon
Imports System.ServiceModel

<ServiceContract(CallbackContract:=GetType(IActiveDirecotrySyncCallback), Namespace:="http://www.sytaria.com")> _
Public Interface IActiveDirecotrySync
    Inherits IRegisterCallback

#Region "Manual Sync"

    ''' <summary>
    ''' Request-reply, unlike Start and Stop, so the caller blocks until the service has taken the
    ''' template.
    ''' </summary>
    <OperationContract()> _
    Sub InitManualSync(ByVal template As DCTemplateHeader)

    ''' <summary>
    ''' One-way, so the caller gets no reply or fault; the outcome shows up through callbacks or
    ''' IsManualSyncRunning.
    ''' </summary>
    <OperationContract(isOneWay:=True)> _
    Sub StartManualSync()

    <OperationContract(isOneWay:=True)> _
    Sub StopManualSync()

    <OperationContract()> _
    Function IsManualSyncRunning() As Boolean

    <OperationContract(isOneWay:=True)> _
    Sub RefreshADScheduleActions()

#End Region

End Interface

Public Interface IActiveDirecotrySyncCallback

    <OperationContract(isOneWay:=True)> _
    Sub InfoMessage(ByVal msg As String)

    <OperationContract(isOneWay:=True)> _
    Sub IsRunningChanged(ByVal status As Boolean)

    <OperationContract(isOneWay:=True)> _
    Sub ProgressChanged(ByVal current As Integer, ByVal total As Integer)

    <OperationContract(isOneWay:=True)> _
    Sub UserSynchronized(ByVal user As DCSyncUser)

    ''' <summary>
    ''' Delivers one header entry together with the entries under it.
    ''' </summary>
    <OperationContract(isOneWay:=True)> _
    Sub LogReady(ByVal header As DCLogEntry, ByVal lines As List(Of DCLogEntry))

End Interface
