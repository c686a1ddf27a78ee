' Keeps the scheduled automatic user-sync actions in step with the settings and runs at most one
' manual sync at a time, forwarding its progress to one registered client. It is a single WCF
' service instance that allows concurrent calls. Settings-change events and restart requests
' either clear the settings cache or rebuild the scheduled actions from the template header rows.
' A client calls RegisterCallback, then InitManualSync. Events from the shared _ManualSync
' collection are then passed to that client's callback, ending with a log built when
' synchronization completes.
Imports RenriVio
Imports WSCommon
Imports DACommon
Imports System.ServiceModel
Imports HelperLibrary
Imports HelperLibrary.ScheduleEngine

<ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single, ConcurrencyMode:=ConcurrencyMode.Multiple)> _
Partial Public Class ActiveDirectorySync
    Implements IActiveDirecotrySync

    ''' <summary>
    ''' Only one client is held at a time, because each RegisterCallback replaces it. Every
    ''' manual-sync handler checks it for Nothing, so events are dropped silently when no client is
    ''' registered.
    ''' </summary>
    Private Callback As IActiveDirecotrySyncCallback

    ''' <summary>
    ''' The incoming channel of the client held in Callback.
    ''' </summary>
    Private CallbackChannel As Object

    Private _ServiceData As EvtaRioServerService

    Public Event Refreshed As EventHandler

    ''' <summary>
    ''' Enabled changes and restart requests rebuild the scheduled actions. Settings, options and
    ''' update-field changes only clear the settings cache.
    ''' </summary>
    Public Sub New(ByVal ServiceData As EvtaRioServerService)
        MyBase.New()
        _ServiceData = ServiceData
        AddHandler ServiceData.EBDataAccess.EvtaRioSettings.ADEnabledChanged, AddressOf EvtaRioSettings_ADEnabledChanged
        AddHandler ServiceData.EBDataAccess.EvtaRioSettings.ADSettingsChanged, AddressOf EvtaRioSettings_ADSettingsChanged
        AddHandler ServiceData.EBDataAccess.EvtaRioSettings.ADOptionsChanged, AddressOf EvtaRioSettings_ADOptionsChanged
        AddHandler ServiceData.EBDataAccess.EvtaRioSettings.ADUpdateFieldsChanged, AddressOf EvtaRioSettings_ADUpdateFieldsChanged
        AddHandler ServiceData.ServiceInfo.RestartADRequired, AddressOf ServiceInfo_RestartADRequired
    End Sub

    ''' <summary>
    ''' Like the other handlers here, it logs and reports any exception instead of letting it reach
    ''' the code that raised the event.
    ''' </summary>
    Private Sub ServiceInfo_RestartADRequired(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            RefreshADScheduleActions()
        Catch ex As Exception
            DALogReport.WriteLine(ex)
            ServiceData.DataAccess.ReportAnomaly(ex)
        End Try
    End Sub

    Public ReadOnly Property ServiceData() As EvtaRioServerService
        Get
            Return _ServiceData
        End Get
    End Property

    Public Sub EvtaRioSettings_ADEnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            RefreshADScheduleActions()
        Catch ex As Exception
            DALogReport.WriteLine(ex)
            ServiceData.DataAccess.ReportAnomaly(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Clearing the cache makes the next read pick up the new values. The scheduled actions already
    ''' built are not rebuilt here.
    ''' </summary>
    Public Sub EvtaRioSettings_ADSettingsChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            DACommonSettings.ClearCache()
        Catch ex As Exception
            DALogReport.WriteLine(ex)
            ServiceData.DataAccess.ReportAnomaly(ex)
        End Try
    End Sub

    Public Sub EvtaRioSettings_ADOptionsChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            DACommonSettings.ClearCache()
        Catch ex As Exception
            DALogReport.WriteLine(ex)
            ServiceData.DataAccess.ReportAnomaly(ex)
        End Try
    End Sub

    Public Sub EvtaRioSettings_ADUpdateFieldsChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            DACommonSettings.ClearCache()
        Catch ex As Exception
            DALogReport.WriteLine(ex)
            ServiceData.DataAccess.ReportAnomaly(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the scheduled actions from the template header rows, one ADScheduleAction per row,
    ''' and hands the full set to UpdateActions. When sync is disabled, every ADScheduleAction is
    ''' removed. If the header query returns Nothing, or any row fails, the method leaves before
    ''' UpdateActions and the existing actions stay as they were.
    ''' </summary>
    Public Sub LoadAutoSync()
        Try
            Dim Result As DataSet
            Dim IsIntranetVal As Byte?
            Dim NewActions As New ArrayListSlim(Of IScheduleAction)

            If Not ServiceData.EBDataAccess.EvtaRioSettings.ADEnabled Then
                ServiceData.ScheduledTasks.Engine.RemoveActions(Of ADScheduleAction)()
                Exit Sub
            End If

            Result = ServiceData.EBDataAccess.GetADTemplateHeader(Nothing, True)
            If Result Is Nothing Then Return


            For Each r As DataRow In Result.Tables(0).Rows
                Dim syncUsers As New SyncUserCollection
                syncUsers.Type = SyncType.Auto
                syncUsers.DataAcess = ServiceData.DataAccess
                syncUsers.Settings = ServiceData.EBDataAccess.Settings


                syncUsers.TemplateHeader.LoadTemplate = False
                ' A null Intranet value is allowed. Only a stored 1 gives 1, so Nothing, 0 or 2
                ' all give 0.
                IsIntranetVal = r.Field(Of Byte?)("Intranet")
                syncUsers.TemplateHeader.Intranet = If(IsIntranetVal.HasValue AndAlso IsIntranetVal.Value = 1, 1, 0)
                syncUsers.TemplateHeader.Filter = r.Field(Of String)("Filter")
                syncUsers.TemplateHeader.OrganizationSys = r.Field(Of Integer)("OrganizationSys")
                syncUsers.TemplateHeader.PrimaryOrganizationSys = r.Field(Of Integer)("PrimaryOrganizationSys")
                syncUsers.TemplateHeader.OrgName = r.Field(Of String)("OrgName")
                syncUsers.TemplateHeader.TemplateDate = r.Field(Of Date)("TemplateDate")
                syncUsers.TemplateHeader.LicenseKey = r.Field(Of String)("LicenseKey")
                ' A null schedule becomes -1 on the template header, while the action's ScheduleID
                ' keeps Nothing. For example, a row with no ScheduleSys yields
                ' TemplateHeader.ScheduleSys = -1 and ScheduleID = Nothing.
                Dim ScheduleSysV As Integer? = r.Field(Of Integer?)("ScheduleSys")
                syncUsers.TemplateHeader.ScheduleSys = If(ScheduleSysV.HasValue, ScheduleSysV.Value, -1)
                ' This is called only after every header field from the row has been filled in.
                syncUsers.LoadFilterTemplate(True)
                Dim NewAction As New ADScheduleAction(syncUsers)
                NewAction.ScheduleID = ScheduleSysV
                NewActions.Add(NewAction)
            Next

            ServiceData.ScheduledTasks.Engine.UpdateActions(Of ADScheduleAction)(NewActions)
        Catch ex As Exception
            DALogReport.WriteLine(ex)
            ServiceData.DataAccess.ReportAnomaly(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The cache is cleared first so LoadAutoSync reads fresh settings. LoadAutoSync catches its
    ''' own errors, so Refreshed is raised even when the rebuild failed. An exception from
    ''' ClearCache, however, reaches the caller.
    ''' </summary>
    Public Sub RefreshADScheduleActions() Implements IActiveDirecotrySync.RefreshADScheduleActions
        DACommonSettings.ClearCache()
        LoadAutoSync()
        RaiseEvent Refreshed(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Does nothing when no sync is in progress, so calling it twice is harmless.
    ''' </summary>
    Public Sub StopManualSync() Implements IActiveDirecotrySync.StopManualSync
        Try
            If Not _ManualSync Is Nothing AndAlso IsRunning Then
                _ManualSync.StopSync()
            End If
        Catch ex As Exception
            DALogReport.WriteLine(ex)
            ServiceData.DataAccess.ReportAnomaly(ex)
        End Try

    End Sub

    ''' <summary>
    ''' A single instance is created with the service and reused for every manual run.
    ''' InitManualSync overwrites its header and settings, and WithEvents wires the Handles methods
    ''' in the Manual Sync region to it.
    ''' </summary>
    Private WithEvents _ManualSync As New SyncUserCollection

    Public ReadOnly Property IsRunning() As Boolean
        Get
            Return Not _ManualSync Is Nothing AndAlso _ManualSync.OnProgress
        End Get
    End Property

    ''' <summary>
    ''' Only configures the shared _ManualSync and does not start it. An organization number of 0 or
    ''' below is returned to the client as a fault. A second request while one is running is refused
    ''' with an info message instead.
    ''' </summary>
    Public Sub InitManualSync(ByVal template As DCTemplateHeader) Implements IActiveDirecotrySync.InitManualSync
        If template.OrganizationSys <= 0 Then
            Throw New FaultException("Invalid Organization")
        End If

        If IsRunning Then
            ' Reuses the status handler so the refusal reaches the registered client, if there is
            ' one, rather than being thrown.
            _ManualSync_StatusInfoChanged(Me, New HelperLibrary.EventArgs(Of String)("Manual Sync. is still running. Only one manual sync is permitted."))
            Exit Sub
        End If


        Try
            template.ExportToTemplateHeader(_ManualSync.TemplateHeader)
            _ManualSync.Type = SyncType.Manual
            _ManualSync.DataAcess = ServiceData.DataAccess
            _ManualSync.Settings = ServiceData.EBDataAccess.Settings
        Catch ex As Exception
            DALogReport.WriteLine(ex)
            ServiceData.DataAccess.ReportAnomaly(ex)
        End Try

    End Sub

    Public Function IsManualSyncRunning() As Boolean Implements IActiveDirecotrySync.IsManualSyncRunning
        Try
            Return IsRunning
        Catch ex As Exception
            DALogReport.WriteLine(ex)
            ServiceData.DataAccess.ReportAnomaly(ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' The sender is compared with the stored channel so that an earlier client's channel closing
    ''' cannot clear a newer client's registration.
    ''' </summary>
    Public Sub ChannelClosed(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If sender Is CallbackChannel Then
                Callback = Nothing
                CallbackChannel = Nothing
            End If
        Catch ex As Exception
            DALogReport.WriteLine(ex)
            ServiceData.DataAccess.ReportAnomaly(ex)
        End Try

    End Sub

    ''' <summary>
    ''' A new registration replaces any previous client. A Closed handler is added to each
    ''' registering channel so the callback is dropped when that channel closes.
    ''' </summary>
    Public Sub RegisterCallback() Implements IActiveDirecotrySync.RegisterCallback
        Try
            Callback = OperationContext.Current.GetCallbackChannel(Of IActiveDirecotrySyncCallback)()
            CallbackChannel = OperationContext.Current.Channel
            AddHandler OperationContext.Current.Channel.Closed, AddressOf ChannelClosed
        Catch ex As Exception
            DALogReport.WriteLine(ex)
            ServiceData.DataAccess.ReportAnomaly(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Clears only Callback and leaves CallbackChannel set. IsRegistered returns False afterward,
    ''' and a later close of that channel just clears both fields again.
    ''' </summary>
    Public Sub UnregisterCallback() Implements IActiveDirecotrySync.UnregisterCallback
        Try
            Callback = Nothing
        Catch ex As Exception
            DALogReport.WriteLine(ex)
            ServiceData.DataAccess.ReportAnomaly(ex)
        End Try
    End Sub

    Public Function IsRegistered() As Boolean Implements IActiveDirecotrySync.IsRegistered
        Try
            If Not Callback Is Nothing Then
                Return True
            End If
        Catch ex As Exception
            DALogReport.WriteLine(ex)
            ServiceData.DataAccess.ReportAnomaly(ex)
        End Try
        Return False
    End Function

#Region "Manual Sync"

    ''' <summary>
    ''' The two integers of the event are passed through unchanged as the callback's two progress
    ''' arguments.
    ''' </summary>
    Private Sub _ManualSync_ProgressChanged(ByVal sender As Object, ByVal e As EventArgs(Of Integer, Integer)) Handles _ManualSync.ProgressChanged
        Try
            If Not Callback Is Nothing Then
                Callback.ProgressChanged(e.Data, e.Tag)
            End If
        Catch ex As Exception
            DALogReport.WriteLine(ex)
            ServiceData.DataAccess.ReportAnomaly(ex)
        End Try
    End Sub

    Private Sub _ManualSync_StateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _ManualSync.StateChanged
        Try
            If Not Callback Is Nothing Then
                Callback.IsRunningChanged(IsRunning)
            End If
        Catch ex As Exception
            DALogReport.WriteLine(ex)
            ServiceData.DataAccess.ReportAnomaly(ex)
        End Try
    End Sub

    Private Sub _ManualSync_StatusInfoChanged(ByVal sender As Object, ByVal e As EventArgs(Of String)) Handles _ManualSync.StatusInfoChanged
        Try
            If Not Callback Is Nothing Then
                Callback.InfoMessage(e.Tag)
            End If
        Catch ex As Exception
            DALogReport.WriteLine(ex)
            ServiceData.DataAccess.ReportAnomaly(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one header log entry for the run plus one detail entry per synchronized user, then
    ''' sends them together through LogReady. When no client is registered, none of this is built or
    ''' sent.
    ''' </summary>
    Private Sub _ManualSync_SynchronizationCompleted(ByVal sender As Object, ByVal e As EventArgs) Handles _ManualSync.SynchronizationCompleted
        Try
            Dim Log As New DCLogEntry
            Dim LogDetails As New List(Of DCLogEntry)
            Dim detail1 As DCLogEntry
            Dim s As SyncUser
            If Not Callback Is Nothing Then
                Callback.InfoMessage("Synchronization Finished")
                ' The final progress is forced to 100 of 100, whatever value was reported last.
                Callback.ProgressChanged(100, 100)

                With Log
                    .LogSys = CInt(_ManualSync.LogHeaderID)
                    .DetailsSys = CInt(_ManualSync.TemplateHeader.OrganizationSys)
                    .Runtime = Date.Now
                    ' The header items are, in order: organization name, log type, run status,
                    ' general error and sync kind. For example, a Manual type gives "Manual
                    ' Sync.".
                    .Items = New List(Of String)(6)
                    .Items.Add(_ManualSync.TemplateHeader.OrgName)
                    .Items.Add(LogHeaderType.ActiveDirectoryUpdate.ToString())
                    .Items.Add(_ManualSync.ActionStatus.ToString())
                    .Items.Add(_ManualSync.GeneralError)
                    .Items.Add(String.Format("{0} Sync.", _ManualSync.Type))
                End With
                For Each s In _ManualSync.SynchronizedUsers
                    detail1 = New DCLogEntry
                    With detail1
                        .LogSys = CInt(_ManualSync.LogHeaderID)
                        .DetailsSys = s.UserSys
                        .Runtime = Date.Now
                        ' The detail items are, in order: user name, action, action status, error
                        ' and updated fields.
                        .Items = New List(Of String)(5)
                        .Items.Add(s.UserName)
                        .Items.Add(s.Action.ToString())
                        .Items.Add(s.ActionStatus.ToString())
                        .Items.Add(s.GeneralError)
                        .Items.Add(s.UpdatedFieldsStr)
                    End With
                    LogDetails.Add(detail1)
                Next s
                Callback.LogReady(Log, LogDetails)
            End If
        Catch ex As Exception
            DALogReport.WriteLine(ex)
            ServiceData.DataAccess.ReportAnomaly(ex)
        End Try
    End Sub

    Private Sub _ManualSync_UserSynchronized(ByVal sender As Object, ByVal e As SyncUserEventArgs) Handles _ManualSync.UserSynchronized
        Try
            If Not Callback Is Nothing Then
                ' Each user is wrapped in a DCSyncUser before being sent to the client.
                Callback.UserSynchronized(New DCSyncUser(e.User))
            End If
        Catch ex As Exception
            DALogReport.WriteLine(ex)
            ServiceData.DataAccess.ReportAnomaly(ex)
        End Try
    End Sub

#End Region

End Class
