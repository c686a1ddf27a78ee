Imports System.Runtime.Serialization
Imports System.ServiceModel

Namespace Global.ServiceInfoService

    ''' <summary>The client of the service's IServiceInfo endpoint.</summary>
    Public Class ServiceInfoClient
        Inherits ClientBase(Of IServiceInfo)
        Implements IServiceInfo

        ''' <summary>
        ''' endpointConfigurationName selects the binding and behaviour settings from the
        ''' configuration file, and remoteAddress gives the address to connect to.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        ''' <summary>
        ''' Every member here forwards unchanged to Channel, the proxy that ClientBase builds. Each
        ''' call is therefore one request to the service, and any communication error or fault from
        ''' it reaches the caller of this method.
        ''' </summary>
        Public Function GetSuperUser() As Boolean Implements IServiceInfo.GetSuperUser
            Return Channel.GetSuperUser()
        End Function

        Public Function GetSuperDebugMode() As Boolean Implements IServiceInfo.GetSuperDebugMode
            Return Channel.GetSuperDebugMode()
        End Function

        Public Function GetServerStartDate() As Date Implements IServiceInfo.GetServerStartDate
            Return Channel.GetServerStartDate()
        End Function

        Public Sub RefreshRegistryKeys() Implements IServiceInfo.RefreshRegistryKeys
            Channel.RefreshRegistryKeys()
        End Sub

        Public Function GetLogFilePath() As String Implements IServiceInfo.GetLogFilePath
            Return Channel.GetLogFilePath()
        End Function

        Public Function GetMaintenanceMode() As Boolean Implements IServiceInfo.GetMaintenanceMode
            Return Channel.GetMaintenanceMode()
        End Function

        Public Sub RefreshSchedulesWithActions() Implements IServiceInfo.RefreshSchedulesWithActions
            Channel.RefreshSchedulesWithActions()
        End Sub

        ''' <summary>
        ''' The event type is passed through as given.
        ''' </summary>
        Public Sub InvokeServiceEvent(ByVal eventType As ServiceEventType) Implements IServiceInfo.InvokeServiceEvent
            Channel.InvokeServiceEvent(eventType)
        End Sub
    End Class

End Namespace

Namespace Global.DispatchQueueService

    ''' <summary>The e-mail of a dispatch job.</summary>
    <DataContract(Name:="DispatchEmailOptions", [Namespace]:="http://www.sytaria.com")>
    Public Class DispatchEmailOptions
        ''' <summary>
        ''' These are serialized under the contract name and namespace in the attribute above. Both
        ''' sides must agree on those names and on each member name, or a member's value does not
        ''' arrive and it reads as Nothing.
        ''' </summary>
        <DataMember()> Public Property ToAddress As String
        <DataMember()> Public Property ToName As String
        <DataMember()> Public Property FromAddress As String
        <DataMember()> Public Property FromName As String
        <DataMember()> Public Property CCAddress As String
        <DataMember()> Public Property BCCAddress As String
        <DataMember()> Public Property Subject As String
        <DataMember()> Public Property Message As String
    End Class

    ''' <summary>A job of the dispatch queue, as the service reports it.</summary>
    <DataContract(Name:="DispatchJob", [Namespace]:="http://www.sytaria.com")>
    Public Class DispatchJob
        ''' <summary>
        ''' DispatchType and Status travel as enum values, so both sides must know the same members
        ''' of those enums for a job to deserialize.
        ''' </summary>
        <DataMember()> Public Property DispatchQueueSys As Integer
        <DataMember()> Public Property DispatchType As AvailableDispatchTypes
        <DataMember()> Public Property Status As DACommon.AvailableStatusTypes
        <DataMember()> Public Property StatusMessage As String
        <DataMember()> Public Property DateTimeInserted As Date
        <DataMember()> Public Property NumberOfRetries As Integer
        ''' <summary>
        ''' A nested contract, which stays Nothing if the service sends no e-mail options for the
        ''' job.
        ''' </summary>
        <DataMember()> Public Property EmailOptions As DispatchEmailOptions
    End Class

    ''' <summary>The duplex client of the service's dispatch queue endpoint.</summary>
    Public Class DispatchJobsServiceClient
        Inherits DuplexClientBase(Of IDispatchJobsService)
        Implements IDispatchJobsService

        ''' <summary>
        ''' Unlike ServiceInfoClient, a duplex client also takes an InstanceContext. That object
        ''' wraps the local object the service calls back into, and it is tied to this client's
        ''' channel.
        ''' </summary>
        Public Sub New(ByVal callbackInstance As InstanceContext, ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(callbackInstance, endpointConfigurationName, remoteAddress)
        End Sub

        ''' <summary>
        ''' RegisterCallback and UnregisterCallback are forwarded as plain calls. IsRegistered lets
        ''' the caller ask the service whether this client's registration is in place.
        ''' </summary>
        Public Sub RegisterCallback() Implements IDispatchJobsService.RegisterCallback
            Channel.RegisterCallback()
        End Sub

        Public Sub UnregisterCallback() Implements IDispatchJobsService.UnregisterCallback
            Channel.UnregisterCallback()
        End Sub

        Public Function IsRegistered() As Boolean Implements IDispatchJobsService.IsRegistered
            Return Channel.IsRegistered()
        End Function

        Public Sub RefreshQueueFromDB() Implements IDispatchJobsService.RefreshQueueFromDB
            Channel.RefreshQueueFromDB()
        End Sub

        ''' <summary>
        ''' This returns no value. In this client, any queue data that results can only come back as
        ''' calls on the callback instance given to the constructor.
        ''' </summary>
        Public Sub GetDispatchQueue() Implements IDispatchJobsService.GetDispatchQueue
            Channel.GetDispatchQueue()
        End Sub

        ''' <summary>
        ''' The two flags and the string are sent as given.
        ''' </summary>
        Public Sub CheckDBForJobs(ByVal blnReprint As Boolean, ByVal blnCheckForEDIOnly As Boolean, ByVal strEDISiteSys As String) Implements IDispatchJobsService.CheckDBForJobs
            Channel.CheckDBForJobs(blnReprint, blnCheckForEDIOnly, strEDISiteSys)
        End Sub

        ''' <summary>
        ''' Like GetDispatchQueue, this returns nothing directly. Any date it produces reaches this
        ''' side through the callback instance.
        ''' </summary>
        Public Sub GetLastCheckForJobsDate() Implements IDispatchJobsService.GetLastCheckForJobsDate
            Channel.GetLastCheckForJobsDate()
        End Sub
    End Class

End Namespace

Namespace Global.ScheduledTasksService

    ''' <summary>A SQL task with its schedule, last and next run, as the service reports it.</summary>
    <DataContract(Name:="ScheduleActionInfo", [Namespace]:="http://www.sytaria.com")>
    Public Class ScheduleActionInfo
        ''' <summary>
        ''' ScheduleSys, LastRuntimeStamp and NextRuntime are nullable, so a task can arrive without
        ''' a schedule, without a last run or without a next run. Code reading them must check
        ''' HasValue first.
        ''' </summary>
        <DataMember()> Public Property ActionSys As Integer
        <DataMember()> Public Property ActionName As String
        <DataMember()> Public Property Description As String
        <DataMember()> Public Property Enabled As Boolean
        <DataMember()> Public Property IsBuiltIn As Boolean
        <DataMember()> Public Property ScheduleSys As Integer?
        <DataMember()> Public Property ScheduleName As String
        <DataMember()> Public Property ScheduleType As HelperLibrary.ScheduleEngine.ScheduleType
        <DataMember()> Public Property LastRuntimeStamp As Date?
        <DataMember()> Public Property NextRuntime As Date?
    End Class

    ''' <summary>The duplex client of the service's scheduled tasks endpoint.</summary>
    Public Class ScheduledTasksClient
        Inherits DuplexClientBase(Of IScheduledTasks)
        Implements IScheduledTasks

        ''' <summary>
        ''' Built the same way as the dispatch queue client: the InstanceContext wraps the local
        ''' object that receives this service's callbacks.
        ''' </summary>
        Public Sub New(ByVal callbackInstance As InstanceContext, ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(callbackInstance, endpointConfigurationName, remoteAddress)
        End Sub

        Public Sub RegisterCallback() Implements IScheduledTasks.RegisterCallback
            Channel.RegisterCallback()
        End Sub

        Public Sub UnregisterCallback() Implements IScheduledTasks.UnregisterCallback
            Channel.UnregisterCallback()
        End Sub

        Public Function IsRegistered() As Boolean Implements IScheduledTasks.IsRegistered
            Return Channel.IsRegistered()
        End Function

        Public Sub Refresh() Implements IScheduledTasks.Refresh
            Channel.Refresh()
        End Sub

        ''' <summary>
        ''' The action's key, its schedule's key and its name are passed together, unchanged, in one
        ''' call.
        ''' </summary>
        Public Sub RunScheduleAction(ByVal actionSys As Integer, ByVal scheduleSys As Integer, ByVal actionName As String) Implements IScheduledTasks.RunScheduleAction
            Channel.RunScheduleAction(actionSys, scheduleSys, actionName)
        End Sub

        ''' <summary>
        ''' Returns no value. Any task list that results arrives through the callback instance
        ''' rather than as a return value.
        ''' </summary>
        Public Sub GetSQLScheduleAction() Implements IScheduledTasks.GetSQLScheduleAction
            Channel.GetSQLScheduleAction()
        End Sub
    End Class

End Namespace
