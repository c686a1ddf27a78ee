' Client-side contract for a WCF service that reports server state and accepts commands.
' Request-reply operations return flags, the server start date and the log file path. One-way
' operations ask the server to reload registry keys or schedules, or to raise a ServiceEventType.
' The enum travels as a data contract, so both sides must share its names and namespace.
Imports ServerAdminCommon
Namespace Global.ServiceInfoService
    
    ''' <summary>
    ''' Every member carries EnumMember, so it serializes by name. The explicit numbers fix each
    ''' name's value, and a number outside 0 to 2 cannot be serialized by the data contract
    ''' serializer.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "3.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="ServiceEventType", [Namespace]:="http://www.sytaria.com")>  _
    Public Enum ServiceEventType
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        RestartChat = 0
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        RestartAD = 1
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        RestartPrint = 2
    End Enum
    
    ''' <summary>
    ''' ConfigurationName must match the contract name in the client endpoint configuration. Each
    ''' Action string must match the service's action so the message reaches the right operation.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute([Namespace]:="http://www.sytaria.com", ConfigurationName:="ServiceInfoService.IServiceInfo")>  _
    Public Interface IServiceInfo
        
        ''' <summary>
        ''' Request-reply: the caller waits until the matching response message arrives or the call
        ''' fails.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IServiceInfo/GetSuperUser", ReplyAction:="http://www.sytaria.com/IServiceInfo/GetSuperUserResponse")>  _
        Function GetSuperUser() As Boolean
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IServiceInfo/GetSuperDebugMode", ReplyAction:="http://www.sytaria.com/IServiceInfo/GetSuperDebugModeResponse")>  _
        Function GetSuperDebugMode() As Boolean
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IServiceInfo/GetServerStartDate", ReplyAction:="http://www.sytaria.com/IServiceInfo/GetServerStartDateResponse")>  _
        Function GetServerStartDate() As Date
        
        ''' <summary>
        ''' IsOneWay means the call returns once the message is sent, so no result or service-side
        ''' fault reaches the caller.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(IsOneWay:=true, Action:="http://www.sytaria.com/IServiceInfo/RefreshRegistryKeys")>  _
        Sub RefreshRegistryKeys()
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IServiceInfo/GetLogFilePath", ReplyAction:="http://www.sytaria.com/IServiceInfo/GetLogFilePathResponse")>  _
        Function GetLogFilePath() As String
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sytaria.com/IServiceInfo/GetMaintenanceMode", ReplyAction:="http://www.sytaria.com/IServiceInfo/GetMaintenanceModeResponse")>  _
        Function GetMaintenanceMode() As Boolean
        
        <System.ServiceModel.OperationContractAttribute(IsOneWay:=true, Action:="http://www.sytaria.com/IServiceInfo/RefreshSchedulesWithActions")>  _
        Sub RefreshSchedulesWithActions()
        
        ''' <summary>
        ''' The caller cannot learn whether the requested restart happened, because no reply comes
        ''' back.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(IsOneWay:=true, Action:="http://www.sytaria.com/IServiceInfo/InvokeServiceEvent")>  _
        Sub InvokeServiceEvent(ByVal eventType As ServiceEventType)
    End Interface
    
End Namespace
