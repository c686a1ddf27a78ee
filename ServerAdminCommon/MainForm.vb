' Runs the admin window for one Windows service. A timer polls the service controller, keeps the
' menu items in step with the service state, and notices database-settings changes made outside
' this window. When the service starts or stops, or its status text changes, the window updates
' itself and then tells every open form that implements IHandleService. Actions that need
' elevation start a new elevated copy of the executable with a command-line switch and close this
' one. When the new copy loads, MainForm_Load reads the matching ApplicationStarter flags and runs
' that action again. Status text, service info and restarts each run on their own BackgroundWorker
' so the UI thread is not blocked.
Imports System.IO

Imports DACommon
Imports HelperLibrary
Imports System.ServiceProcess

Imports System.ComponentModel

Public Class MainForm

    ''' <summary>
    ''' Last database settings this window has seen. They are declared without a type, so they are
    ''' Object. The timer compares them with the live settings to detect changes made elsewhere.
    ''' </summary>
    Private cachedDBServer, cachedDBUserName, cachedDBPassword, cachedDBName

    ''' <summary>
    ''' Shared and nullable so the elevation check runs only once, on the first read of IsUserAdmin,
    ''' and the answer is kept for the life of the process.
    ''' </summary>
    Private Shared IsUserAdminField As Boolean?
    Private IsServiceRunningField As Boolean
    ''' <summary>
    ''' Set only while the timer tick runs the select-service flow. Any tick that starts while a
    ''' prompt is pumping messages returns at once instead of running the flow a second time.
    ''' </summary>
    Private WaitingForCloseDialog As Boolean = False 'Sometimes closing the other form is slow
    ''' <summary>
    ''' Set when the select-service form is opened. FormClosing reads it to turn the next user close
    ''' into a hide.
    ''' </summary>
    Private OpenSelectServiceFormField As Boolean

    Private Sub ServiceControlPanelToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ServiceControlPanelToolStripMenuItem.Click
        ' When this process is not elevated, LaunchMeAsAdmin starts an elevated copy with
        ' -openservicecp and returns False, so nothing opens here. The elevated copy sees
        ' ApplicationStarter.OpenServiceCP on load and calls this handler again, and there
        ' IsUserAdmin is True.
        If Not LaunchMeAsAdmin("-openservicecp") Then
            Exit Sub
        End If
        OpenServiceForm()
    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        OpenAboutForm()
    End Sub

    Private Sub MainForm_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed

    End Sub

    Private Sub MainForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Try
            ' Closing the main window ends the whole application, so any other open forms go with
            ' it.
            Application.Exit()
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            ' Only a user close made while the select-service flag is set is turned into a hide
            ' and cancelled. The flag is then cleared, so the next user close goes through. Other
            ' close reasons, such as Application.Exit, are never cancelled.
            If e.CloseReason = CloseReason.UserClosing AndAlso OpenSelectServiceForm Then
                RefreshShowInTray(False)
                e.Cancel = True
                OpenSelectServiceForm = False
            End If
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Subscribed in MainForm_Load. It copies the current settings into the snapshot so the next
    ''' tick sees no difference. The tick raises this same event after it has already updated the
    ''' fields, so in that case it writes the same values again.
    ''' </summary>
    Private Sub Settings_DBSettingsChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            cachedDBServer = DataAccess.Settings.DBServer
            cachedDBName = DataAccess.Settings.DBName
            cachedDBUserName = DataAccess.Settings.DBUsername
            cachedDBPassword = DataAccess.Settings.DBPassword
        Catch ex As Exception
            AdvMessageBox.Show(ex)
        End Try
    End Sub

    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try
            ' Skips all runtime setup when the form is being hosted by the designer.
            If Me.DesignMode Then
                Return
            End If
            SetDefaultFonts(Me)
            LabelSuperDebugMode.Font = New Font("Tahoma", 8, FontStyle.Bold)
            LabelSuperDebugMode.ForeColor = Color.Red
            LabelSuperDebugMode.Visible = SuperDebugMode
            StartTrayProcess()
            Me.Text = GenerateWindowTitle(ServerForm.Main, Nothing, Nothing)
            ' The handler is attached before the snapshot is taken, so a change reported from this
            ' point on still refreshes the cached values.
            AddHandler DataAccess.Settings.DBSettingsChanged, AddressOf Settings_DBSettingsChanged
            cachedDBServer = DataAccess.Settings.DBServer
            cachedDBName = DataAccess.Settings.DBName
            cachedDBUserName = DataAccess.Settings.DBUsername
            cachedDBPassword = DataAccess.Settings.DBPassword
            ' The select-service item is shown only when more than one service instance exists.
            ' With one or zero instances there is nothing to choose.
            ToolStripMenuItemSelectService.Visible = ApplicationStarter.ServiceInstancesCount > 1
            ' The settings form opens either because the command line asked for it or because this
            ' is the first run.
            If ApplicationStarter.OpenSettingsForm OrElse (DataAccess.Settings.FirstRun) Then
                CommonData.OpenSettingsForm(True)
                Me.Visible = True
            End If
            ' Each flag set from the command line replays one menu action in this instance.
            ' Usually this follows an elevated relaunch.
            If ApplicationStarter.OpenDBLog Then
                viewDBLogToolStripMenuItem_Click(Me, EventArgs.Empty)
            End If
            If ApplicationStarter.OpenServiceCP Then
                ServiceControlPanelToolStripMenuItem_Click(Me, EventArgs.Empty)
            End If
            If ApplicationStarter.OpenServiceLog Then
                ToolStripMenuItemViewServiceLog_Click(Me, EventArgs.Empty)
            End If
            If ApplicationStarter.OpenAdminLog Then
                ToolStripMenuItemOpenAdminLog_Click(Me, EventArgs.Empty)
            End If
            ' The start, stop or restart that an elevated relaunch (LaunchMeAsAdmin) was asked for.
            Select Case ApplicationStarter.ServiceAction
                Case "start"
                    StartServiceToolStripMenuItem_Click(Me, EventArgs.Empty)
                Case "stop"
                    StopServiceToolStripMenuItem_Click(Me, EventArgs.Empty)
                Case "restart"
                    RestartServiceToolStripMenuItem_Click(Me, EventArgs.Empty)
            End Select
            ' Cleared after dispatch so the requested action runs only once.
            ApplicationStarter.ServiceAction = Nothing

            Me.Icon = My.Resources.ServerAlt
            AddHandler SettingFormClosed, AddressOf SettingsForm_Closed
            ' Besides enabling the timer, the first tick is queued with BeginInvoke. Status and
            ' menu states are then worked out as soon as Load returns, without waiting a full
            ' timer interval.
            Me.TimerCheckService.Enabled = True
            Me.BeginInvoke(New EventHandler(AddressOf TimerCheckService_Tick), TimerCheckService, e)

        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    Private Sub SettingsForm_Closed(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' After the settings form closes, the window is shown normally unless the tray setting
            ' is on.
            If Not DataAccess.Settings.ShowInTray Then
                RefreshShowInTray(True)
            End If
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Refresh the show in the tray state if the form is not visible
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Public Sub RefreshShowInTray(ByVal value As Boolean)
        'There are 3 elements that do the magic
        Me.Visible = value
        ' True shows the window normally with a taskbar button. False hides it, removes the
        ' taskbar button and minimizes it.
        Me.ShowInTaskbar = value
        Me.WindowState = If(value, FormWindowState.Normal, FormWindowState.Minimized)
    End Sub

    Protected Shared ReadOnly Property IsUserAdmin() As Boolean
        Get
            If Not IsUserAdminField.HasValue Then
                ' On later Windows versions, the elevation type of the current process token
                ' decides the answer.
                If Environment.OSVersion.Version.Major < 6 Then
                    'this is windows XP, no need to launch as admin
                    IsUserAdminField = True
                Else
                    Dim tokenType = ProcessPrivilege.GetProcessElevationType(Process.GetCurrentProcess().Handle)
                    Dim isAdmin As Integer
                    ' The Default and Full elevation types count as admin. Any other value, such
                    ' as the limited type, counts as not admin.
                    Select Case tokenType
                        Case TOKEN_ELEVATION_TYPE.TokenElevationTypeDefault
                            isAdmin = 1
                        Case TOKEN_ELEVATION_TYPE.TokenElevationTypeFull
                            isAdmin = 1
                        Case Else
                            isAdmin = 0
                    End Select
                    IsUserAdminField = (isAdmin <> 0)
                End If
            End If
            Return IsUserAdminField.Value
        End Get
    End Property

    ''' <summary>
    ''' Returns True at once when the process is already elevated. Otherwise it starts an elevated
    ''' copy and returns the cached False, so the caller stops and this instance exits.
    ''' </summary>
    Protected Shared Function LaunchMeAsAdmin(ByVal parameter As String) As Boolean
        If Not IsUserAdmin Then
            Try
                'Restart program and run as admin
                Dim startInfo As ProcessStartInfo = New ProcessStartInfo
                startInfo.FileName = Application.ExecutablePath
                ' Spaces in the display name become '|' so the name reaches the new process as one
                ' argument. Example: switch -start with service "My Service" gives the arguments "
                ' -start -xMy|Service".
                startInfo.Arguments = String.Format(" {0} -x{1}", parameter, DirectCast(Controller, ServiceController).DisplayName.Replace(" "c, "|"c))
                startInfo.Verb = "runas"
                Process.Start(startInfo)
                'Close this instance
                Application.Exit()
            Catch ex As Exception
                ' If the elevated copy cannot be started, for example because the UAC prompt is
                ' declined, the error is only logged and Application.Exit is not reached. The
                ' function still returns False, so the caller does nothing and this instance keeps
                ' running.
                DALogReport.WriteLine(ex)
            End Try
        End If
        Return IsUserAdmin
    End Function

    Private Sub SettingsToolStripSubMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SettingsToolStripSubMenuItem.Click
        Try
            If Not LaunchMeAsAdmin("-opensettings") Then
                Exit Sub
            End If
            CommonData.OpenSettingsForm(True)
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    Private Sub SchedulesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SchedulesToolStripMenuItem.Click
        OpenSchedulesForm()
    End Sub

    ''' <summary>
    ''' Holds the running state as of the last tick. The tick acts only when the real status differs
    ''' from this, so ServiceStarted and ServiceStopped fire once per transition.
    ''' </summary>
    Public Property IsServiceRunning() As Boolean
        Get
            Return IsServiceRunningField
        End Get
        Set(ByVal value As Boolean)
            IsServiceRunningField = value
        End Set
    End Property

    Private Sub TimerCheckService_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerCheckService.Tick
        If WaitingForCloseDialog Then
            'We are waiting for the user to make a decision
            Return
        End If
        ' Drops the cached settings so the comparison below reads fresh values.
        DACommonSettings.ClearCache()
        ' If any of the four database settings changed outside this window, the snapshot is
        ' updated first, then the data-access cache is cleared and the connection string rebuilt.
        ' Only after that is the change event raised, so subscribers see the new connection.
        If cachedDBServer <> DataAccess.Settings.DBServer OrElse cachedDBName <> DataAccess.Settings.DBName OrElse cachedDBUserName <> DataAccess.Settings.DBUsername OrElse cachedDBPassword <> DataAccess.Settings.DBPassword Then
            cachedDBServer = DataAccess.Settings.DBServer
            cachedDBName = DataAccess.Settings.DBName
            cachedDBUserName = DataAccess.Settings.DBUsername
            cachedDBPassword = DataAccess.Settings.DBPassword
            DACommon.DataAccess.ClearCache()
            DACommon.DataAccess.ConnectionString = DataAccess.Settings.GetConnectionString()
            DataAccess.Settings.RaiseEventDBSettingsChanged()
        End If
        ' The stored last-connected service is compared with this window's service, ignoring case.
        ' On a mismatch, the stored name is passed on and the select-service flow runs with a
        ' sender of Nothing, which skips the confirmation prompt. The rest of this tick is then
        ' skipped.
        If Not DACommonSettings.LastConnectedService.ToLower = DirectCast(Controller, ServiceController).DisplayName.ToLower Then
            ApplicationStarter.ServiceDisplayName = DACommonSettings.LastConnectedService
            ServiceSelectorForm.IgnoreLastConnectedService = False
            WaitingForCloseDialog = True
            ToolStripMenuItemSelectService_Click(Nothing, EventArgs.Empty)
            WaitingForCloseDialog = False
            Return
        End If
        Try
            ' Refresh makes the Status reads below use the current service state instead of the
            ' value cached by the controller.
            DirectCast(Controller, ServiceController).Refresh()
            Try
                EnableServiceMenuItems()
            Catch ex As Exception
                DALogReport.WriteLine(ex)
                ' If the menu cannot be updated, the error is logged and the rest of this tick is
                ' skipped. The next tick tries again.
                Exit Sub
            End Try
            ' Only one status-text query runs at a time. A tick that finds the worker busy simply
            ' skips starting it.
            If Not bwCheckService.IsBusy Then
                bwCheckService.RunWorkerAsync()
            End If
            ' Running now but not before counts as a start. The window reacts first, then every
            ' open IHandleService form. Each form is called in its own Try, so one failure does
            ' not stop the others from being notified.
            If DirectCast(Controller, ServiceController).Status = ServiceControllerStatus.Running AndAlso Not IsServiceRunning Then
                IsServiceRunning = True
                ServiceStarted()
                For Each frm As Form In Application.OpenForms
                    Dim iHandleService = TryCast(frm, IHandleService)
                    If iHandleService IsNot Nothing Then
                        Try
                            iHandleService.ServiceStarted()
                        Catch ex As Exception
                            DALogReport.WriteLine(ex)
                        End Try
                    End If
                Next
            ElseIf DirectCast(Controller, ServiceController).Status <> ServiceControllerStatus.Running AndAlso IsServiceRunning Then
                IsServiceRunning = False
                ServiceStopped()
                For Each frm As Form In Application.OpenForms
                    Dim iHandleService = TryCast(frm, IHandleService)
                    If iHandleService IsNot Nothing Then
                        Try
                            iHandleService.ServiceStopped()
                        Catch ex As Exception
                            DALogReport.WriteLine(ex)
                        End Try
                    End If
                Next
            End If

        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the controller itself because it is also called after a restart finishes, outside
    ''' the timer tick.
    ''' </summary>
    Private Sub EnableServiceMenuItems()
        DirectCast(Controller, ServiceController).Refresh()
        ' Running enables Stop, Restart and the service log. Stopped enables only Start. Pending
        ' or paused states disable all four, so no command is sent during a transition.
        If DirectCast(Controller, ServiceController).Status = ServiceControllerStatus.Running Then
            EnableRestartServiceItem(True)
            EnableStartServiceItem(False)
            EnableStopServiceItem(True)
            EnableServiceLogItem(True)
        ElseIf DirectCast(Controller, ServiceController).Status = ServiceControllerStatus.Stopped Then
            EnableRestartServiceItem(False)
            EnableStartServiceItem(True)
            EnableStopServiceItem(False)
            EnableServiceLogItem(False)
        Else
            EnableRestartServiceItem(False)
            EnableStartServiceItem(False)
            EnableStopServiceItem(False)
            EnableServiceLogItem(False)
        End If
    End Sub

    Private Sub EnableServiceLogItem(ByVal enable As Boolean)
        Me.ToolStripMenuItemViewServiceLog.Enabled = enable
    End Sub

    Private Sub EnableStartServiceItem(ByVal enable As Boolean)
        Me.StartServiceToolStripMenuItem.Enabled = enable
    End Sub

    Private Sub EnableStopServiceItem(ByVal enable As Boolean)
        Me.StopServiceToolStripMenuItem.Enabled = enable
    End Sub

    Private Sub EnableRestartServiceItem(ByVal enable As Boolean)
        Me.RestartServiceToolStripMenuItem.Enabled = enable
    End Sub

    ''' <summary>
    ''' Loads service data on the info worker when it is idle. If the worker is busy,
    ''' SetWCFAndConnectionData is called directly on the calling thread instead.
    ''' </summary>
    Protected Overridable Sub ServiceStarted()
        If Not bwServiceInfo.IsBusy Then
            bwServiceInfo.RunWorkerAsync()
        Else
            SetWCFAndConnectionData()
        End If
        SqlTasksUCObj.ServiceStarted()
        LabelSuperDebugMode.Visible = SuperDebugMode
    End Sub

    ''' <summary>
    ''' Clears the service data and hides the debug label while the service is down.
    ''' </summary>
    Protected Overridable Sub ServiceStopped()
        ClearWCFData()
        SqlTasksUCObj.ServiceStopped()
        LabelSuperDebugMode.Visible = False
    End Sub

    ''' <summary>
    ''' By default the new status text is only passed to SqlTasksUCObj. Derived forms may override
    ''' this.
    ''' </summary>
    Protected Overridable Sub ServiceStatusChanged(ByVal status As String)
        SqlTasksUCObj.ServiceStatusChanged(status)
    End Sub

    Private Sub ToolStripMenuItemOpenAdminLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemOpenAdminLog.Click
        Try
            ' Opens the log file with the shell's default program. If the process was started only
            ' to open this log, it exits afterwards.
            System.Diagnostics.Process.Start(DALogReport.FileName)
            If ApplicationStarter.OpenAdminLog Then
                Application.Exit()
            End If
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    Private Sub ToolStripMenuItemViewServiceLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemViewServiceLog.Click
        Try
            ' Opens the service log the same way. The process exits afterwards when it was started
            ' only for this.
            System.Diagnostics.Process.Start(ServiceInfo.GetLogFilePath())
            If ApplicationStarter.OpenServiceLog Then
                Application.Exit()
            End If
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Empty here. Load calls it when the DB-log flag is set, so any behaviour comes from an
    ''' override.
    ''' </summary>
    Public Overridable Sub viewDBLogToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles viewDBLogToolStripMenuItem.Click

    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Try
            Application.Exit()
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    Private Sub MainForm_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        Try

        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    Private Sub StartServiceToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartServiceToolStripMenuItem.Click

        Try
            ' A start request is sent only when the service is fully stopped. The timer picks up
            ' the status changes that follow.
            If DirectCast(Controller, ServiceController).Status = ServiceControllerStatus.Stopped Then
                If Not LaunchMeAsAdmin("-start") Then
                    Exit Sub
                End If
                DirectCast(Controller, ServiceController).Start()
            End If
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    Private Sub StopServiceToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StopServiceToolStripMenuItem.Click
        Try
            ' A stop request is sent only while the service is running. Pending states are
            ' ignored.
            If DirectCast(Controller, ServiceController).Status = ServiceControllerStatus.Running Then
                If Not LaunchMeAsAdmin("-stop") Then
                    Exit Sub
                End If
                DirectCast(Controller, ServiceController).Stop()
            End If
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    Private Sub RestartServiceToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RestartServiceToolStripMenuItem.Click
        Try
            ' Ignored unless the service is running and no restart is already in progress.
            If DirectCast(Controller, ServiceController).Status <> ServiceControllerStatus.Running OrElse Me.BackgroundWorkerRestartService.IsBusy Then
                Exit Sub
            End If
            If Not LaunchMeAsAdmin("-restart") Then
                Exit Sub
            End If
            ' The restart runs on a worker thread so the window stays responsive while the service
            ' stops and starts.
            Me.BackgroundWorkerRestartService.RunWorkerAsync()
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    Private Sub BackgroundWorkerRestartService_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorkerRestartService.DoWork
        ' Runs on the worker thread. Any exception it throws reaches RunWorkerCompleted as
        ' e.Error.
        Controller.Restart()
    End Sub

    Private Sub BackgroundWorkerRestartService_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorkerRestartService.RunWorkerCompleted
        ' Does nothing once the form is disposed, when the work was cancelled, or before the
        ' window handle exists, because the marshalling and menu updates below all need a live
        ' window.
        If Me.IsDisposed Then
            Exit Sub
        End If
        If e.Cancelled Then
            Exit Sub
        End If
        If Not Me.IsHandleCreated Then
            Exit Sub
        End If
        If Me.InvokeRequired Then
            ' If called off the UI thread, the same handler is queued on the UI thread with its
            ' original arguments, and this call ends.
            Me.BeginInvoke(New TwoParamsSub(AddressOf BackgroundWorkerRestartService_RunWorkerCompleted), sender, e)
            Exit Sub
        End If
        Me.EnableServiceMenuItems()
        ' A failed restart is only logged. The menu has already been set from the real service
        ' state.
        If e.Error IsNot Nothing Then
            DALogReport.WriteLine(e.Error)
        End If
    End Sub

    Private Property OpenSelectServiceForm() As Boolean
        Get
            Return OpenSelectServiceFormField
        End Get
        Set(ByVal value As Boolean)
            OpenSelectServiceFormField = value
        End Set
    End Property

    Private Sub ToolStripMenuItemSelectService_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemSelectService.Click
        Try
            ' A sender of Nothing means the timer tick called this method, and the prompt is
            ' skipped. A user click needs an explicit Yes, and the default button is No.
            If sender Is Nothing OrElse MessageBox.Show("Are you sure you want to close all open forms and open the select service form?", Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                OpenSelectServiceForm = True
                Dim mainHandle = ServiceSelectorForm.Handle
                ' Disposes every open form except the service selector. The loop relies on each
                ' disposed form leaving Application.OpenForms, which moves later forms down one
                ' index. The local i keeps its value between loop passes, and i -= 1 then i += 1
                ' holds the same index after a removal. Example: [selector, main, settings] skips
                ' index 0, disposes main at 1, then disposes settings, which has moved to 1. The
                ' count is then 1 and the loop ends.
                While Application.OpenForms.Count > 1
                    Dim i As Integer
                    If Not Application.OpenForms(i).Handle = mainHandle Then
                        Application.OpenForms(i).Dispose()
                        i -= 1
                    End If
                    i += 1
                End While
                ServiceSelectorForm.HideMe = False
                ServiceSelectorForm.Show()
                ServiceSelectorForm.RefreshForm(True)
            Else
                ' On No, the current service is recorded as the last connected one.
                DACommonSettings.LastConnectedService = DirectCast(Controller, ServiceController).DisplayName
            End If
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    Private Sub MainForm_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        'since the form only showed as selectform, we need to hide again if we are opening the settingsform and it was first run
        If Visible AndAlso DataAccess IsNot Nothing AndAlso DataAccess.Settings IsNot Nothing AndAlso DataAccess.Settings.FirstRun Then
            Visible = False
        End If
    End Sub

    Protected Overridable Sub HelpToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpToolStripMenuItem1.Click

    End Sub

    Private Sub ToolStripMenuItemOpenApp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemOpenApp.Click
        Try
            Process.Start(Path.GetDirectoryName(Application.ExecutablePath))
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' Brings the window to the front when this one message number arrives. Every other message
        ' goes to the default handling.
        If m.Msg = 32769 Then
            User32.BringWindowToTop(Handle)
        Else
            MyBase.WndProc(m)
        End If
    End Sub

    Private Sub bwServiceInfo_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bwServiceInfo.DoWork
        ' Runs on the worker thread. Any exception is passed to RunWorkerCompleted as e.Error.
        SetWCFAndConnectionData()
    End Sub

    Private Sub bwServiceInfo_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bwServiceInfo.RunWorkerCompleted
        Try
            ' A failure is only logged. The debug label is still updated from SuperDebugMode.
            If e.Error IsNot Nothing Then
                DALogReport.WriteLine(e.Error)
            End If
            LabelSuperDebugMode.Visible = SuperDebugMode
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    Private Sub bwCheckService_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bwCheckService.DoWork
        ' Builds the status text off the UI thread. While Controller.ServiceStartupType holds and
        ' the service is running, the text is "Started at <date>". If that date cannot be read, or
        ' the service is not running, the controller's status string is used. Otherwise the text
        ' is empty.
        If Controller.ServiceStartupType Then
            If DirectCast(Controller, ServiceController).Status = ServiceControllerStatus.Running Then
                Try
                    e.Result = String.Format("Started at {0}", ServiceInfo.GetServerStartDate())
                Catch ex As Exception
                    e.Result = Controller.StatusStr
                    DALogReport.WriteLine(ex)
                End Try
            Else
                e.Result = Controller.StatusStr
            End If
        Else
            e.Result = String.Empty
        End If
    End Sub

    Private Sub bwCheckService_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bwCheckService.RunWorkerCompleted
        Try
            Dim Result = String.Empty
            If e.Error IsNot Nothing Then
                DALogReport.WriteLine(e.Error)
            End If
            ' A missing result, for example after an error, becomes an empty string. Listeners
            ' therefore always receive a String.
            Result = TryCast(e.Result, String)
            If Result Is Nothing Then
                Result = String.Empty
            End If
            ' Listeners are notified only when the text actually changes. Example: two ticks in a
            ' row that both produce "Started at …" trigger one notification, not two.
            If Not Result = ServiceStatus Then
                ServiceStatus = Result
                ServiceStatusChanged(ServiceStatus)
                For Each frm As Form In Application.OpenForms
                    Dim iHandleService = TryCast(frm, IHandleService)
                    If iHandleService IsNot Nothing Then
                        Try
                            iHandleService.ServiceStatusChanged(ServiceStatus)
                        Catch ex As Exception
                            DALogReport.WriteLine(ex)
                        End Try
                    End If
                Next
            End If
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

End Class
