Imports System.Runtime.Serialization
Imports System.ServiceModel

' The service side of the contracts the admin program calls, with the wire names and namespaces of
' its clients (ServiceInfoService, DispatchQueueService and ScheduledTasksService in the admin).

<DataContract(Name:="ServiceEventType", [Namespace]:="http://www.sytaria.com")>
Public Enum ServiceEventType
    ''' <summary>
    ''' With DataContract serialization each enum member travels by its name, so renaming a member
    ''' breaks the admin's copy of the enum while renumbering it does not.
    ''' </summary>
    <EnumMember()> RestartChat = 0
    <EnumMember()> RestartAD = 1
    <EnumMember()> RestartPrint = 2
End Enum

''' <summary>
''' WCF matches operations by contract name and namespace, so Name and Namespace here must stay
''' equal to those of the admin's client contract.
''' </summary>
<ServiceContract(Name:="IServiceInfo", [Namespace]:="http://www.sytaria.com")>
Public Interface IServiceInfo
    <OperationContract()> Function GetSuperUser() As Boolean
    <OperationContract()> Function GetSuperDebugMode() As Boolean
    <OperationContract()> Function GetServerStartDate() As Date
    ''' <summary>
    ''' One-way, so the caller does not wait and gets no error back; ServiceInfo serves it by
    ''' clearing the DACommonSettings cache.
    ''' </summary>
    <OperationContract(IsOneWay:=True)> Sub RefreshRegistryKeys()
    <OperationContract()> Function GetLogFilePath() As String
    <OperationContract()> Function GetMaintenanceMode() As Boolean
    ''' <summary>
    ''' Reaches ScheduledTasks.Refresh, which makes the owning service clear the settings cache and
    ''' reload every schedule and action into the engine.
    ''' </summary>
    <OperationContract(IsOneWay:=True)> Sub RefreshSchedulesWithActions()
    ''' <summary>
    ''' ServiceInfo raises an event only for RestartChat and RestartAD.
    ''' </summary>
    <OperationContract(IsOneWay:=True)> Sub InvokeServiceEvent(ByVal eventType As ServiceEventType)
End Interface

''' <summary>
''' Built by ScheduledTasks.GetSQLScheduleActionInfo from one SQL task in the engine and the
''' schedule it names.
''' </summary>
<DataContract(Name:="ScheduleActionInfo", [Namespace]:="http://www.sytaria.com")>
Public Class ScheduleActionInfo
    <DataMember()> Public Property ActionSys As Integer
    <DataMember()> Public Property ActionName As String
    <DataMember()> Public Property Description As String
    <DataMember()> Public Property Enabled As Boolean
    <DataMember()> Public Property IsBuiltIn As Boolean
    <DataMember()> Public Property ScheduleSys As Integer?
    ''' <summary>
    ''' ScheduleName and Description are Nothing when the engine holds no schedule for ScheduleSys.
    ''' </summary>
    <DataMember()> Public Property ScheduleName As String
    ''' <summary>
    ''' Taken from the schedule's class: OnStartup or RunOnce for those two classes, and Recurrent
    ''' for any other schedule, including a missing one.
    ''' </summary>
    <DataMember()> Public Property ScheduleType As HelperLibrary.ScheduleEngine.ScheduleType
    <DataMember()> Public Property LastRuntimeStamp As Date?
    <DataMember()> Public Property NextRuntime As Date?
End Class

''' <summary>
''' The admin implements this; the service calls it on each channel registered through
''' RegisterCallback, so the results of the one-way requests arrive here instead of as return
''' values.
''' </summary>
Public Interface IScheduledTasksCallback
    <OperationContract(IsOneWay:=True)> Sub GetSQLScheduleActionResult(ByVal SQLActionList() As ScheduleActionInfo)
    <OperationContract(IsOneWay:=True)> Sub RunScheduleActionResult(ByVal actionSys As Integer, ByVal msg As String, ByVal hasError As Boolean)
End Interface

''' <summary>
''' A client that has not called RegisterCallback on its session gets no answer to Refresh,
''' RunScheduleAction or GetSQLScheduleAction, since every answer goes only to registered channels.
''' </summary>
<ServiceContract(Name:="IScheduledTasks", [Namespace]:="http://www.sytaria.com", CallbackContract:=GetType(IScheduledTasksCallback))>
Public Interface IScheduledTasks
    Inherits IRegisterCallback
    <OperationContract(IsOneWay:=True)> Sub Refresh()
    ''' <summary>
    ''' A scheduleSys of zero or less matches the action whatever its schedule; actionName is used
    ''' only in the result messages.
    ''' </summary>
    <OperationContract(IsOneWay:=True)> Sub RunScheduleAction(ByVal actionSys As Integer, ByVal scheduleSys As Integer, ByVal actionName As String)
    <OperationContract(IsOneWay:=True)> Sub GetSQLScheduleAction()
End Interface

''' <summary>
''' All and None lie outside the 0 to 3 range of the real channels; DispatchQueue asks only for
''' Email jobs, passing 1 as an integer.
''' </summary>
<DataContract(Name:="AvailableDispatchTypes", [Namespace]:="http://www.sytaria.com")>
Public Enum AvailableDispatchTypes
    <EnumMember()> All = 100
    <EnumMember()> Print = 0
    <EnumMember()> Email = 1
    <EnumMember()> Fax = 2
    <EnumMember()> EDI = 3
    <EnumMember()> None = 99
End Enum

<DataContract(Name:="DispatchEmailOptions", [Namespace]:="http://www.sytaria.com")>
Public Class DispatchEmailOptions
    <DataMember()> Public Property ToAddress As String
    <DataMember()> Public Property ToName As String
    <DataMember()> Public Property FromAddress As String
    <DataMember()> Public Property FromName As String
    <DataMember()> Public Property CCAddress As String
    <DataMember()> Public Property BCCAddress As String
    <DataMember()> Public Property Subject As String
    <DataMember()> Public Property Message As String
End Class

''' <summary>
''' Filled from one row of the dispatch queue by DispatchQueue.LoadQueue; Send then changes Status
''' and StatusMessage on the same object.
''' </summary>
<DataContract(Name:="DispatchJob", [Namespace]:="http://www.sytaria.com")>
Public Class DispatchJob
    <DataMember()> Public Property DispatchQueueSys As Integer
    <DataMember()> Public Property DispatchType As AvailableDispatchTypes
    <DataMember()> Public Property Status As DACommon.AvailableStatusTypes
    <DataMember()> Public Property StatusMessage As String
    <DataMember()> Public Property DateTimeInserted As Date
    <DataMember()> Public Property NumberOfRetries As Integer
    <DataMember()> Public Property EmailOptions As DispatchEmailOptions
End Class

Public Interface IDispatchJobsServiceCallback
    ''' <summary>
    ''' Carries the whole queue and the job being sent, which is Nothing between checks.
    ''' </summary>
    <OperationContract(IsOneWay:=True)> Sub SetDispatchQueue(ByVal QueueData() As DispatchJob, ByVal DispatchJobObj As DispatchJob)
    <OperationContract(IsOneWay:=True)> Sub AddDispatchJobItems(ByVal DispatchJobObjArr() As DispatchJob)
    <OperationContract(IsOneWay:=True)> Sub RemoveDispatchJobItem(ByVal DispatchJobObj As DispatchJob)
    <OperationContract(IsOneWay:=True)> Sub SetLastQueueCheckDate(ByVal CheckDate As Date)
    <OperationContract(IsOneWay:=True)> Sub UpdateCurrentlyProcessedJob(ByVal DispatchJobObj As DispatchJob)
End Interface

<ServiceContract(Name:="IDispatchJobsService", [Namespace]:="http://www.sytaria.com", CallbackContract:=GetType(IDispatchJobsServiceCallback))>
Public Interface IDispatchJobsService
    Inherits IRegisterCallback
    <OperationContract(IsOneWay:=True)> Sub RefreshQueueFromDB()
    <OperationContract(IsOneWay:=True)> Sub GetDispatchQueue()
    ''' <summary>
    ''' DispatchQueue starts a check only when blnCheckForEDIOnly is False, and the check runs on
    ''' the thread pool.
    ''' </summary>
    <OperationContract(IsOneWay:=True)> Sub CheckDBForJobs(ByVal blnReprint As Boolean, ByVal blnCheckForEDIOnly As Boolean, ByVal strEDISiteSys As String)
    ''' <summary>
    ''' The answer comes back through SetLastQueueCheckDate, not as a return value.
    ''' </summary>
    <OperationContract(IsOneWay:=True)> Sub GetLastCheckForJobsDate()
End Interface
