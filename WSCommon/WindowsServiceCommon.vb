Imports System.Configuration
Imports System.ServiceModel
Imports System.ServiceProcess
Imports DACommon
Imports HelperLibrary
Imports HelperLibrary.ScheduleEngine

''' <summary>
''' The base of the maker's Windows services. OnStart loads the schedules and the SQL tasks into
''' the schedule engine (the check-queue action doing the work of the dispatch queue), opens the
''' admin program's endpoints ServiceInfo, ScheduledTasks and DispatchQueue under BaseAddress,
''' writes the start log and starts the engine; a refresh of ScheduledTasks reloads them; each run
''' of an action is recorded in the database. OnStop calls every CloseWrapper and stops the engine.
''' A derived service names its settings and data access.
''' </summary>
Public MustInherit Class WindowsServiceCommon
    Inherits ServiceBase

    Private dataAccessValue As CommonDataAccess
    Private startDate As DateTime
    Protected ReadOnly CloseWrapperList As New List(Of CloseWrapper)
    Private WithEvents scheduledTasksValue As ScheduledTasks
    Private WithEvents engine As Engine
    Private serviceInfoValue As ServiceInfo
    Private dispatchQueueValue As DispatchQueue

    Protected Sub New()
        scheduledTasksValue = New ScheduledTasks(Me)
        engine = scheduledTasksValue.Engine
        serviceInfoValue = New ServiceInfo(Me)
        dispatchQueueValue = New DispatchQueue(Me)
    End Sub

    Public ReadOnly Property DispatchQueue As DispatchQueue
        Get
            Return dispatchQueueValue
        End Get
    End Property

    Public ReadOnly Property DataAccess As CommonDataAccess
        Get
            Return dataAccessValue
        End Get
    End Property

    Public ReadOnly Property ScheduledTasks As ScheduledTasks
        Get
            Return scheduledTasksValue
        End Get
    End Property

    Public ReadOnly Property ServiceInfo As ServiceInfo
        Get
            Return serviceInfoValue
        End Get
    End Property

    Public ReadOnly Property ServerStartDate As DateTime
        Get
            Return startDate
        End Get
    End Property

    ''' <summary>The instance this process runs, from the InstanceName app setting; empty for the default one.</summary>
    Public ReadOnly Property InstanceName As String
        Get
            Return If(ConfigurationManager.AppSettings("InstanceName"), String.Empty)
        End Get
    End Property

    ''' <summary>
    ''' The service's log file beside its exe, named as the tray's Service Log item looks for it: the
    ''' part of the service name after "-" (DefaultInstance when there is none) and "Service.log".
    ''' </summary>
    Public ReadOnly Property LogFilePath As String
        Get
            Dim nameParts As String() = ServiceName.Split("-"c)
            Return IO.Path.Combine(IO.Path.GetDirectoryName([GetType]().Assembly.Location), If(nameParts.Length > 1, nameParts(1), "DefaultInstance") & "Service.log")
        End Get
    End Property

    ''' <summary>The base address of the service's WCF hosts: net.pipe://localhost/ServiceName.</summary>
    Public ReadOnly Property BaseAddress As String
        Get
            Return String.Format("net.pipe://localhost/{0}", ServiceName)
        End Get
    End Property

    Protected MustOverride Function GetSettingsObj() As DACommonSettings
    Protected MustOverride Function GetDataAccessObj(ByVal Settings As DACommonSettings) As CommonDataAccess

    ''' <summary>Builds the settings and the data access, and points DataAccess at the database they name.</summary>
    Public Sub CreateSettingsAndDataAccess()
        Dim settings As DACommonSettings = GetSettingsObj()
        dataAccessValue = GetDataAccessObj(settings)
        DACommon.DataAccess.ConnectionString = settings.GetConnectionString()
    End Sub

    ''' <summary>
    ''' Whether the database answers, trying for up to CheckSQLServerSeconds (app setting, 30 by
    ''' default) before the start gives up; each failure is written to the log file.
    ''' </summary>
    Public Function CheckSQLServer(ByVal args() As String) As Boolean
        Dim seconds As Integer = 30
        Integer.TryParse(ConfigurationManager.AppSettings("CheckSQLServerSeconds"), seconds)
        Dim giveUp As DateTime = Date.Now.AddSeconds(seconds)
        Do
            Try
                If DataAccess.TestConnection() Then Return True
            Catch ex As Exception
                DALogReport.WriteLine("[SQL Server Check]: " & ex.Message)
            End Try
            If Date.Now >= giveUp Then Return False
            Threading.Thread.Sleep(1000)
        Loop
    End Function

    Protected Overrides Sub OnStart(ByVal args() As String)
        startDate = Date.Now
        LoadSchedulesAndSqlTasks()
        OpenHost(serviceInfoValue, GetType(IServiceInfo), "ServiceInfo")
        OpenHost(scheduledTasksValue, GetType(IScheduledTasks), "ScheduledTasks")
        OpenHost(dispatchQueueValue, GetType(IDispatchJobsService), "DispatchQueue")
        DBLogOnStart()
        engine.Start()
    End Sub

    ''' <summary>Hosts one of the admin program's services at BaseAddress/name; a host that fails to open is logged.</summary>
    Private Sub OpenHost(ByVal service As Object, ByVal contract As Type, ByVal name As String)
        Try
            Dim host As New ServiceHost(service)
            host.AddServiceEndpoint(contract, New NetNamedPipeBinding(), BaseAddress & "/" & name)
            host.Open()
            CloseWrapperList.Add(AddressOf host.Close)
        Catch ex As Exception
            DALogReport.WriteLine(ex)
            DataAccess.ReportAnomaly(ex)
        End Try
    End Sub

    Protected Overrides Sub OnStop()
        For Each closer As CloseWrapper In CloseWrapperList
            Try
                closer.Invoke()
            Catch ex As Exception
                DALogReport.WriteLine(ex)
            End Try
        Next
        CloseWrapperList.Clear()
        engine.Stop()
        DALogReport.WriteLine(String.Format("[{0}]: Stopped", ServiceName))
    End Sub

    ''' <summary>The generic start entry, in the log file.</summary>
    Protected Overridable Sub DBLogOnStart()
        DALogReport.WriteLine(String.Format("[{0}]: Started", ServiceName))
    End Sub

    ''' <summary>Reloads every schedule and the SQL tasks into the engine.</summary>
    Protected Overridable Sub ScheduledTasks_Refreshed(ByVal sender As Object, ByVal e As EventArgs) Handles scheduledTasksValue.Refreshed
        DACommonSettings.ClearCache()
        LoadSchedulesAndSqlTasks()
    End Sub

    Private Sub LoadSchedulesAndSqlTasks()
        engine.UpdateSchedules(DataAccess.GetScheduleEx(Nothing))
        engine.UpdateActions(Of SQLScheduleAction)(DataAccess.GetSQLScheduleActions())
        Dim checks As ArrayListSlim(Of IScheduleAction) = DataAccess.GetDispatchQueueScheduleAction()
        For Each check As ScheduleAction In checks
            check.ActionWork = AddressOf dispatchQueueValue.CheckQueue
        Next
        engine.UpdateActions(Of DispatchQueueScheduleAction)(checks)
    End Sub

    ''' <summary>Records a finished run of an action: its history row and last run time.</summary>
    Private Sub engine_ActionInvoked(ByVal sender As Object, ByVal e As EventArgs(Of IScheduleAction, ScheduleHistoryItem)) Handles engine.ActionInvoked
        Try
            If e.Data.Error IsNot Nothing Then DALogReport.WriteLine(e.Data.Error)
            If Not e.Data.ScheduleID.HasValue Then Exit Sub
            Dim parameters As New ArrayList(Of Item)
            parameters.Add(New Item("ScheduleSys", e.Data.ScheduleID.Value))
            parameters.Add(New Item("ScheduleActionSys", e.Data.ActionID))
            parameters.Add(New Item("StartTime", e.Tag.StartTime))
            parameters.Add(New Item("EndTime", e.Tag.EndTime))
            DataAccess.InsertScheduleHistory(parameters)
        Catch ex As Exception
            DALogReport.WriteLine(ex)
            DataAccess.ReportAnomaly(ex)
        End Try
    End Sub
End Class
