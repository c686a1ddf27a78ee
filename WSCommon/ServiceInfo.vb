Imports System.Configuration
Imports System.ServiceModel
Imports DACommon

''' <summary>What the admin program asks of the running service, and the events it can raise in it.</summary>
<ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single, ConcurrencyMode:=ConcurrencyMode.Multiple)>
Public Class ServiceInfo
    Implements IServiceInfo

    Private ReadOnly owner As WindowsServiceCommon

    ''' <summary>
    ''' Both events are raised by InvokeServiceEvent on the thread of the one-way WCF call.
    ''' </summary>
    Public Event RestartChatRequired As EventHandler
    Public Event RestartADRequired As EventHandler

    Public Sub New(ByVal owner As WindowsServiceCommon)
        Me.owner = owner
    End Sub

    ''' <summary>Whether the app setting SuperUser is "1".</summary>
    Public Function GetSuperUser() As Boolean Implements IServiceInfo.GetSuperUser
        ' A missing setting gives Nothing, which is not "1", so the answer is False.
        Return ConfigurationManager.AppSettings("SuperUser") = "1"
    End Function

    ''' <summary>Whether the app setting SuperDebugMode is "1".</summary>
    Public Function GetSuperDebugMode() As Boolean Implements IServiceInfo.GetSuperDebugMode
        Return ConfigurationManager.AppSettings("SuperDebugMode") = "1"
    End Function

    Public Function GetServerStartDate() As Date Implements IServiceInfo.GetServerStartDate
        Return owner.ServerStartDate
    End Function

    Public Sub RefreshRegistryKeys() Implements IServiceInfo.RefreshRegistryKeys
        ' Only the cache is cleared; the schedules and actions already loaded stay in the engine
        ' until RefreshSchedulesWithActions.
        DACommonSettings.ClearCache()
    End Sub

    Public Function GetLogFilePath() As String Implements IServiceInfo.GetLogFilePath
        ' The path set by CatchUnhandledExceptions.StartCatch from the owner's LogFilePath.
        Return DALogReport.FileName
    End Function

    Public Function GetMaintenanceMode() As Boolean Implements IServiceInfo.GetMaintenanceMode
        ' Runs through the shared DataAccess connection string, not through owner.DataAccess.
        Dim ds As DataSet = DACommon.DataAccess.ExecuteCommand(GlobalLibrary.Global.DB_GetMaintenanceMode)
        ' A null DataSet or no rows reads as not in maintenance; otherwise the first column of the
        ' first row must be a non-null Boolean.
        Return ds IsNot Nothing AndAlso ds.Tables(0).Rows.Count > 0 AndAlso ds.Tables(0).Rows(0).Field(Of Boolean)(0)
    End Function

    Public Sub RefreshSchedulesWithActions() Implements IServiceInfo.RefreshSchedulesWithActions
        ' Takes the same path as the admin calling ScheduledTasks.Refresh directly.
        owner.ScheduledTasks.Refresh()
    End Sub

    Public Sub InvokeServiceEvent(ByVal eventType As ServiceEventType) Implements IServiceInfo.InvokeServiceEvent
        ' Any other value, such as RestartPrint, raises nothing.
        If eventType = ServiceEventType.RestartChat Then RaiseEvent RestartChatRequired(Me, EventArgs.Empty)
        If eventType = ServiceEventType.RestartAD Then RaiseEvent RestartADRequired(Me, EventArgs.Empty)
    End Sub
End Class
