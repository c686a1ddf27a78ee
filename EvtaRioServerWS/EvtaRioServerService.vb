' Runs the server as a Windows service. OnStart builds settings and data access and stops early on
' a first run or a failed SQL Server check. Otherwise it starts the chat service, hosts it and the
' Active Directory sync object as WCF ServiceHosts on BaseAddress, creates the Exchange sync
' helper and forces one schedule refresh. OnStop takes the matching early exits, stops chat and
' manual AD sync, and hands the hosts to CloseWrapperList before the base stop. Failures are
' written to DALogReport and reported as anomalies rather than rethrown.
Imports WSCommon
Imports DACommon
Imports RenriVio
Imports HelperLibrary
Imports System.ServiceModel

Public Class EvtaRioServerService
    Inherits WSCommon.WindowsServiceCommon
    ''' <summary>
    ''' These stay Nothing until OnStart passes its first-run and SQL checks, so OnStop tests each
    ''' one before use.
    ''' </summary>
    Private chatHost As ServiceHost
    Private activeDirectorySyncHost As ServiceHost
    Private activeSync As ActiveDirectorySync
    Private exSync As ExchangeSync
    Private chat As ChatService

    Public ReadOnly Property EBDataAccess() As EvtaRioServerDataAccess
        Get
            ' CType gives Nothing when DataAccess is Nothing, which OnStart and OnStop test for; a
            ' data access object of any other type throws InvalidCastException here.
            Return CType(Me.DataAccess, EvtaRioServerDataAccess)
        End Get
    End Property

    Const BaseServiceName As String = "EvtaRio Server Service"

    Protected Overrides Sub OnStart(ByVal args() As String)
        Try
            CatchUnhandledExceptions.StartCatch(Me)
            Me.CreateSettingsAndDataAccess()
            ' On a first run, or with no data access, this returns before MyBase.OnStart, so no
            ' hosts or sync objects exist.
            If (Me.EBDataAccess Is Nothing) OrElse EBDataAccess.Settings.FirstRun Then
                Exit Sub
            End If

            If Not Me.CheckSQLServer(args) Then
                Exit Sub
            End If

            MyBase.OnStart(args)

            InitializeComponent()

            ' This has its own Try, so a failed validation is logged and reported but the chat and
            ' sync hosts still start.
            Try
                EBDataAccess.ValidateOrganizationsChatServerAndPortNumber()
            Catch SqlEx As Exception
                DALogReport.WriteLine(SqlEx)
                If Me.DataAccess IsNot Nothing Then
                    Me.DataAccess.ReportAnomaly(SqlEx, 0)
                End If
            End Try

            ' The chat service is started before its host opens, and the host wraps this same
            ' instance.
            chat = New ChatService(Me)
            chat.Start()

            chatHost = New ServiceHost(chat, New Uri(BaseAddress))
            chatHost.Open()

            activeSync = New ActiveDirectorySync(Me)
            activeDirectorySyncHost = New ServiceHost(activeSync, New Uri(BaseAddress))
            activeDirectorySyncHost.Open()

            exSync = New ExchangeSync(Me)

            ' This must come after activeSync and exSync are built, because the refresh calls into
            ' both; it loads the AD and Exchange schedules once at startup.
            ScheduledTasks_Refreshed(Me, EventArgs.Empty)
        Catch Ex As SystemException
            DALogReport.WriteLine(Ex)
            If Me.DataAccess IsNot Nothing Then
                Me.DataAccess.ReportAnomaly(Ex, 0)
            End If
        End Try
    End Sub

    Protected Overrides Sub DBLogOnStart()
        MyBase.DBLogOnStart()
        ' The same "Started" entry is written under three log headers: WindowsService,
        ' DATABASE_CONNECTIVITY and InspectionEngineServer.
        Me.DataAccess.InsertLogLine(-1, "Windows Service Started", LogLineType.WindowsService, LogStatusType.Complete, String.Empty, Nothing, 0, "Windows Service", LogHeaderType.WindowsService, LogStatusType.Complete, "Started", Nothing)
        Me.DataAccess.InsertLogLine(-1, "Windows Service Started", LogLineType.WindowsService, LogStatusType.Complete, String.Empty, Nothing, 0, "Windows Service", LogHeaderType.DATABASE_CONNECTIVITY, LogStatusType.Complete, "Started", Nothing)
        Me.DataAccess.InsertLogLine(-1, "Windows Service Started", LogLineType.WindowsService, LogStatusType.Complete, String.Empty, Nothing, 0, "Windows Service", LogHeaderType.InspectionEngineServer, LogStatusType.Complete, "Started", Nothing)

    End Sub

    Protected Overrides Sub OnStop()
        Try
            ' No data access means OnStart returned before the base start, so even MyBase.OnStop
            ' is skipped.
            If EBDataAccess Is Nothing Then
                Exit Sub
            End If

            ' A first run only reached the base start, so only the base stop is done.
            If EBDataAccess.Settings.FirstRun Then
                MyBase.OnStop()
                Exit Sub
            End If

            If chat IsNot Nothing Then
                chat.Stop()
            End If

            If activeSync IsNot Nothing Then
                activeSync.StopManualSync()
            End If

            ' The hosts are not closed here; their Close methods are queued in CloseWrapperList
            ' before MyBase.OnStop runs.
            If chatHost IsNot Nothing Then
                CloseWrapperList.Add(New CloseWrapper(AddressOf chatHost.Close))
            End If
            If activeDirectorySyncHost IsNot Nothing Then
                CloseWrapperList.Add(New CloseWrapper(AddressOf activeDirectorySyncHost.Close))
            End If

            MyBase.OnStop()

            CatchUnhandledExceptions.StopCatch()
        Catch EX As Exception
            DALogReport.WriteLine(EX)
            If Me.DataAccess IsNot Nothing Then
                Me.DataAccess.ReportAnomaly(EX, 0)
            End If
        End Try
    End Sub

    Private Sub InitializeComponent()

    End Sub

    Protected Overrides Function GetDataAccessObj(ByVal Settings As DACommon.DACommonSettings) As DACommon.CommonDataAccess
        ' The cast expects the JalvoBexSettings built by GetSettingsObj; any other settings type
        ' throws InvalidCastException.
        Return New EvtaRioServerDataAccess(CType(Settings, JalvoBexSettings))
    End Function

    Protected Overrides Function GetSettingsObj() As DACommon.DACommonSettings
        ' The key ends in ServiceName, so an instance with the suffix "-Two" reads its own
        ' registry settings apart from the base instance.
        Dim RegKey As String = "HKEY_LOCAL_MACHINE\Software\Sytaria\EvtaRioServer\" & Me.ServiceName
        Return New JalvoBexSettings(RegKey)
    End Function

    Public Sub New()
        ' For InstanceName "Two" this gives "EvtaRio Server Service-Two". It must match the
        ' installed service name.
        If String.IsNullOrEmpty(Me.InstanceName) Then
            ' A null or empty InstanceName gives the plain base name.
            Me.ServiceName = BaseServiceName
        Else
            Me.ServiceName = BaseServiceName & "-" & Me.InstanceName
        End If
    End Sub

    Protected Overrides Sub ScheduledTasks_Refreshed(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            MyBase.ScheduledTasks_Refreshed(sender, e)

            ' If this runs before OnStart has built activeSync and exSync, the
            ' NullReferenceException is caught, logged and reported.
            activeSync.RefreshADScheduleActions()
            exSync.RefreshAutoSync()
        Catch ex As Exception
            DALogReport.WriteLine(ex)
            Me.DataAccess.ReportAnomaly(ex, 0)
        End Try
    End Sub
End Class
