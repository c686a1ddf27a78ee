' Declares the duplex service contracts a client uses to reach the dispatch queue, print, EDI,
' continuous-import and scheduled-task services, plus the enum of dispatch kinds passed between
' them. Each service contract names a callback contract through CallbackContract, so a client must
' open a duplex channel and supply an object that implements the matching callback interface.
' Apart from the two IsRegistered functions, every operation is one-way: the caller does not wait,
' and anything the service sends back arrives later as a call on the callback interface. Client
' and service match only through the Action strings, namespaces and contract names declared here.
Option Strict Off
Option Explicit On

Imports ServerAdminCommon
Imports System.Runtime.Serialization
Imports System


Namespace Global.DispatchQueueService
    
    ''' <summary>
    ''' Serialized as a data contract, so each value travels by its member name, not its number;
    ''' renaming a member breaks exchange with a peer that still uses the old name. The numbers are
    ''' not contiguous: the four concrete kinds are 0 to 3, while None and All sit apart at 99 and
    ''' 100.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute(Name:="AvailableDispatchTypes", [Namespace]:="http://www.sytaria.com"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "3.0.0.0")>  _
    Public Enum AvailableDispatchTypes As Integer
        
        ''' <summary>
        ''' A member added without EnumMember could not be serialized, so every value that may cross
        ''' the channel needs this attribute.
        ''' </summary>
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        All = 100
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Print = 0
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Email = 1
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Fax = 2
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        EDI = 3
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        None = 99
    End Enum
    
    ''' <summary>
    ''' ConfigurationName is the string a client endpoint's contract setting must match.
    ''' CallbackContract makes the contract duplex, so a proxy for it can only be built with an
    ''' instance context that holds an IDispatchJobsServiceCallback implementation.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(Namespace:="http://www.sytaria.com", ConfigurationName:="DispatchQueueService.IDispatchJobsService", CallbackContract:=GetType(IDispatchJobsServiceCallback))>  _
    Public Interface IDispatchJobsService
        
        ''' <summary>
        ''' The three registration operations use IRegisterCallback actions, not
        ''' IDispatchJobsService ones, and IScheduledTasks declares the same three action strings,
        ''' so the service must expect exactly these values. Being one-way, a failed registration is
        ''' not reported back through this call.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IRegisterCallback/RegisterCallback", IsOneWay:=true)>  _
        Sub RegisterCallback()
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IRegisterCallback/UnregisterCallback", IsOneWay:=true)>  _
        Sub UnregisterCallback()
        
        ''' <summary>
        ''' The only request-reply operation in this contract: the caller blocks until the
        ''' IsRegisteredResponse message arrives, which lets it confirm what the one-way
        ''' RegisterCallback cannot.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IRegisterCallback/IsRegistered", ReplyAction:="http://www.sytaria.com/IRegisterCallback/IsRegisteredResponse")>  _
        Function IsRegistered() As Boolean
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IDispatchJobsService/RefreshQueueFromDB", IsOneWay:=true)>  _
        Sub RefreshQueueFromDB()
        
        ''' <summary>
        ''' No reply message exists, so the queue can reach the client only through a callback call
        ''' such as SetDispatchQueue, and the client's callback channel must still be open to
        ''' receive it.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IDispatchJobsService/GetDispatchQueue", IsOneWay:=true)>  _
        Sub GetDispatchQueue()
        
        ''' <summary>
        ''' All three arguments go in one one-way message; the outcome of the check is visible to
        ''' the client only through callback calls.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IDispatchJobsService/CheckDBForJobs", IsOneWay:=true)>  _
        Sub CheckDBForJobs(ByVal blnReprint As Boolean, ByVal blnCheckForEDIOnly As Boolean, ByVal strEDISiteSys As String)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IDispatchJobsService/GetLastCheckForJobsDate", IsOneWay:=true)>  _
        Sub GetLastCheckForJobsDate()
    End Interface
    
    ''' <summary>
    ''' Implemented by the client and invoked by the service over the duplex channel. Every
    ''' operation is one-way, so the service does not wait for the client to handle a call. Its
    ''' action strings use the IDispatchJobsService path and must match what the service sends.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")>  _
    Public Interface IDispatchJobsServiceCallback
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IDispatchJobsService/SetDispatchQueue", IsOneWay:=true)>  _
        Sub SetDispatchQueue(ByVal QueueData() As DispatchJob, ByVal DispatchJobObj As DispatchJob)
        
        ''' <summary>
        ''' Several jobs arrive in one call as an array, while removal and progress updates below
        ''' carry one job each.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IDispatchJobsService/AddDispatchJobItems", IsOneWay:=true)>  _
        Sub AddDispatchJobItems(ByVal DispatchJobObjArr() As DispatchJob)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IDispatchJobsService/RemoveDispatchJobItem", IsOneWay:=true)>  _
        Sub RemoveDispatchJobItem(ByVal DispatchJobObj As DispatchJob)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IDispatchJobsService/SetLastQueueCheckDate", IsOneWay:=true)>  _
        Sub SetLastQueueCheckDate(ByVal CheckDate As Date)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IDispatchJobsService/UpdateCurrentlyProcessedJob", IsOneWay:=true)>  _
        Sub UpdateCurrentlyProcessedJob(ByVal DispatchJobObj As DispatchJob)
    End Interface
    
    ''' <summary>
    ''' Same duplex pattern as IDispatchJobsService, but its registration operations have their own
    ''' action names and there is no IsRegistered, so registration cannot be confirmed through this
    ''' contract.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(Namespace:="http://www.sytaria.com", ConfigurationName:="DispatchQueueService.IPrintService", CallbackContract:=GetType(IPrintServiceCallback))>  _
    Public Interface IPrintService
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IPrintService/RefreshPrinters", IsOneWay:=true)>  _
        Sub RefreshPrinters()
        
        ''' <summary>
        ''' One-way, so the date can return only through
        ''' IPrintServiceCallback.SetPrintersLastRefreshDate.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IPrintService/GetPrintersLastRefreshDate", IsOneWay:=true)>  _
        Sub GetPrintersLastRefreshDate()
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IPrintService/RegisterPrintCallback", IsOneWay:=true)>  _
        Sub RegisterPrintCallback()
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IPrintService/UnregisterPrintCallback", IsOneWay:=true)>  _
        Sub UnregisterPrintCallback()
    End Interface
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")>  _
    Public Interface IPrintServiceCallback
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IPrintService/SetPrintersLastRefreshDate", IsOneWay:=true)>  _
        Sub SetPrintersLastRefreshDate(ByVal LastRefresh As Date)
    End Interface
    
    ''' <summary>
    ''' Has no query operations: the client triggers a refresh and registers, and per-site results
    ''' arrive unprompted through IEDIServiceCallback.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(Namespace:="http://www.sytaria.com", ConfigurationName:="DispatchQueueService.IEDIService", CallbackContract:=GetType(IEDIServiceCallback))>  _
    Public Interface IEDIService
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IEDIService/RefreshEDISites", IsOneWay:=true)>  _
        Sub RefreshEDISites()
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IEDIService/RegisterEDIServiceCallback", IsOneWay:=true)>  _
        Sub RegisterEDIServiceCallback()
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IEDIService/UnregisterEDIServiceCallback", IsOneWay:=true)>  _
        Sub UnregisterEDIServiceCallback()
    End Interface
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")>  _
    Public Interface IEDIServiceCallback
        
        ''' <summary>
        ''' Both EDI callbacks pass an integer key first, so a client can update a single entry per
        ''' call without receiving a full list.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IEDIService/SetLastEDIRunDate", IsOneWay:=true)>  _
        Sub SetLastEDIRunDate(ByVal EdiSiteSys As Integer, ByVal LastRunDate As Date)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IEDIService/SetLastEDISiteError", IsOneWay:=true)>  _
        Sub SetLastEDISiteError(ByVal EdiSiteSys As Integer, ByVal EDISiteError As String)
    End Interface
    
    ''' <summary>
    ''' Mirrors IEDIService operation for operation, but with its own action names and callback
    ''' interface.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(Namespace:="http://www.sytaria.com", ConfigurationName:="DispatchQueueService.IContinuousImportService", CallbackContract:=GetType(IContinuousImportServiceCallback))>  _
    Public Interface IContinuousImportService
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IContinuousImportService/RefreshContImportSites", IsOneWay:=true)>  _
        Sub RefreshContImportSites()
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IContinuousImportService/RegisterContImportServiceCallback", IsOneWay:=true)>  _
        Sub RegisterContImportServiceCallback()
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IContinuousImportService/UnregisterContImportServiceCallback", IsOneWay:=true)>  _
        Sub UnregisterContImportServiceCallback()
    End Interface
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")>  _
    Public Interface IContinuousImportServiceCallback
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IContinuousImportService/SetLastContImportRunDate", IsOneWay:=true)>  _
        Sub SetLastContImportRunDate(ByVal ContImportSiteSys As Integer, ByVal LastRunDate As Date)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IContinuousImportService/SetLastContImportSiteError", IsOneWay:=true)>  _
        Sub SetLastContImportSiteError(ByVal ContImportSiteSys As Integer, ByVal ContImportSiteError As String)
    End Interface
    
End Namespace

Namespace Global.ScheduledTasksService
    
    ''' <summary>
    ''' Sits in a separate namespace but shares the IRegisterCallback action strings with
    ''' IDispatchJobsService; the two stay distinct through their ConfigurationName and callback
    ''' contract.
    ''' </summary>
    <System.ServiceModel.ServiceContractAttribute(Namespace:="http://www.sytaria.com", ConfigurationName:="ScheduledTasksService.IScheduledTasks", CallbackContract:=GetType(IScheduledTasksCallback)),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")>  _
    Public Interface IScheduledTasks
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IRegisterCallback/RegisterCallback", IsOneWay:=true)>  _
        Sub RegisterCallback()
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IRegisterCallback/UnregisterCallback", IsOneWay:=true)>  _
        Sub UnregisterCallback()
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IRegisterCallback/IsRegistered", ReplyAction:="http://www.sytaria.com/IRegisterCallback/IsRegisteredResponse")>  _
        Function IsRegistered() As Boolean
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IScheduledTasks/Refresh", IsOneWay:=true)>  _
        Sub Refresh()
        
        ''' <summary>
        ''' Sent one-way, so the outcome returns later through RunScheduleActionResult, whose
        ''' actionSys argument lets the client match the result to this request.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IScheduledTasks/RunScheduleAction", IsOneWay:=true)>  _
        Sub RunScheduleAction(ByVal actionSys As Integer, ByVal scheduleSys As Integer, ByVal actionName As String)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IScheduledTasks/GetSQLScheduleAction", IsOneWay:=true)>  _
        Sub GetSQLScheduleAction()
    End Interface
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")>  _
    Public Interface IScheduledTasksCallback
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IScheduledTasks/GetSQLScheduleActionResult", IsOneWay:=true)>  _
        Sub GetSQLScheduleActionResult(ByVal SQLActionList() As ScheduleActionInfo)
        
        ''' <summary>
        ''' A single call reports both outcomes, and hasError marks the failing case.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IScheduledTasks/RunScheduleActionResult", IsOneWay:=true)>  _
        Sub RunScheduleActionResult(ByVal actionSys As Integer, ByVal msg As String, ByVal hasError As Boolean)
        
    End Interface
End Namespace
