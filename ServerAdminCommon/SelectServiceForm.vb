' Lets the user pick one of the installed Windows services whose display name starts with the
' configured service name, or picks one automatically, then hides itself and opens the main window
' or a form requested at startup. RefreshForm lists the matching services and chooses a service in
' this order: a name passed through ApplicationStarter, the last connected service, then the only
' service when exactly one exists. Otherwise it waits for the Connect button. Every chosen service
' goes through SetServiceCommonData and then ShowNeededDialog, which replaces the shared
' CommonData.MainFormObj. Connection data is filled on a background worker while the service is
' running.
Imports HelperLibrary
Imports DACommon

Public Class SelectServiceForm
    ''' <summary>
    ''' Set by ShowNeededDialog; VisibleChanged then keeps the form hidden for good.
    ''' </summary>
    Public HideMe As Boolean
    ''' <summary>
    ''' Set after an automatic connection so a later RefreshForm does not reconnect to the last
    ''' service again; nothing resets it.
    ''' </summary>
    Public IgnoreLastConnectedService As Boolean

    Private Sub SelectServiceForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
    End Sub

    Private Sub SelectServiceForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            CommonData.SetDefaultFonts(Me)
            Me.Icon = My.Resources.ServiceAlt
            Me.Text = CStr(CommonData.GenerateWindowTitle(ServerForm.SelectService, Nothing, Nothing))
            Me.RefreshForm()

        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Passing True for toSelect skips the splash screen but otherwise runs the same selection
    ''' logic.
    ''' </summary>
    Public Sub RefreshForm(Optional toSelect As Boolean = False)
        ' The query is deferred, so Count, ToList and FirstOrDefault each re-run the filter and
        ' sort.
        Dim serversQuery = From service In serviceControllerServices.GetServices
                 Where service.DisplayName.StartsWith(CommonData.CustomActions.ServiceName)
                 Order By service.ServiceName
                 Select service

        ApplicationStarter.ServiceInstancesCount = serversQuery.Count
        Me.cobServices.DataSource = serversQuery.ToList
        Me.cobServices.ValueMember = "DisplayName"
        Me.cobServices.DisplayMember = "DisplayName"
        ' Any earlier main form is disposed so that a refresh starts without one.
        If CommonData.MainFormObj IsNot Nothing AndAlso Not CommonData.MainFormObj.IsDisposed Then
            CommonData.MainFormObj.Dispose()
        End If
        CommonData.MainFormObj = Nothing

        ' The branch is empty on purpose: when a startup flag asks for a specific form, no splash
        ' is shown. The splash appears only when an automatic connection is likely.
        If ApplicationStarter.OpenAdminLog OrElse ApplicationStarter.OpenDBLog OrElse ApplicationStarter.OpenServiceCP OrElse ApplicationStarter.OpenServiceLog OrElse ApplicationStarter.OpenSettingsForm Then
        ElseIf DACommonSettings.ConnectToLastConnectedService OrElse ApplicationStarter.ServiceInstancesCount = 1 OrElse (Not String.IsNullOrEmpty(ApplicationStarter.ServiceDisplayName)) Then
            If Not toSelect Then
                CommonData.OpenSplashForm()
            End If
        End If

        ' An explicit service name wins over saved settings. It is cleared afterwards so that a
        ' later refresh falls through to the other rules.
        If Not String.IsNullOrEmpty(ApplicationStarter.ServiceDisplayName) Then
            CommonData.SetServiceCommonData(ApplicationStarter.ServiceDisplayName, True)
            Me.SetWCFAndConnectionData()
            DACommonSettings.LastConnectedService = ApplicationStarter.ServiceDisplayName
            Me.ShowNeededDialog()
            ApplicationStarter.ServiceDisplayName = Nothing
            ApplicationStarter.IsMinimized = False
            IgnoreLastConnectedService = True
            Return
        End If

        ' Starting minimized uses the last service even when connect-by-default is off.
        If ApplicationStarter.IsMinimized OrElse (DACommonSettings.ConnectToLastConnectedService AndAlso Not IgnoreLastConnectedService) Then
            If Not String.IsNullOrEmpty(DACommonSettings.LastConnectedService) Then
                IgnoreLastConnectedService = True
                CommonData.SetServiceCommonData(DACommonSettings.LastConnectedService, True)
                Me.SetWCFAndConnectionData()
                ApplicationStarter.IsMinimized = False
                Me.ShowNeededDialog()
                Return
            End If
        End If

        ' With exactly one matching service it connects at once. There is no Return, so the combo
        ' box and check box below are still filled.
        If serversQuery.Count = 1 Then
            Dim service = serversQuery.FirstOrDefault
            If service IsNot Nothing Then
                CommonData.SetServiceCommonData(service.DisplayName, True)
                Me.SetWCFAndConnectionData()
                DACommonSettings.LastConnectedService = service.DisplayName
            End If
            Me.ShowNeededDialog()
        End If

        ' Preselects the last service when the user must choose.
        Me.cobServices.Text = DACommonSettings.LastConnectedService
        Me.CheckBoxConnectByDefault.Checked = DACommonSettings.ConnectToLastConnectedService
    End Sub

    Private Sub ShowNeededDialog()
        Me.HideMe = True
        Me.Visible = False
        If CommonData.MainFormObj IsNot Nothing AndAlso Not CommonData.MainFormObj.IsDisposed Then
            CommonData.MainFormObj.Dispose()
        End If
        CommonData.MainFormObj = CommonData.CustomActions.GetMainFormObject()
        ' The new main form is told whether the service is running, read from the shared
        ' controller.
        CommonData.MainFormObj.IsServiceRunning = CType(CommonData.Controller, System.ServiceProcess.ServiceController).Status = ServiceProcess.ServiceControllerStatus.Running
        ' The flags are checked in order, so if several are set only the first one counts: service
        ' control panel, then DB log, then settings, and otherwise the main form.
        If ApplicationStarter.OpenServiceCP Then
            CommonData.OpenServiceForm()
        ElseIf ApplicationStarter.OpenDBLog Then
            ' On first run a DB-log request cannot proceed, so the application exits after the
            ' warning.
            If CommonData.DataAccess.Settings.FirstRun Then
                MessageBox.Show("Please adjust your Settings first.", "Open Active Log", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Application.Exit()
            Else
                CommonData.CustomActions.OpenDBLogForm()
            End If
        ElseIf ApplicationStarter.OpenSettingsForm Then
            CommonData.OpenSettingsForm(False)
        Else
            CommonData.MainFormObj.Show()
        End If
    End Sub

    Private Sub cmdConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdConnect.Click
        Try
            ' With nothing selected, the click does nothing.
            If Me.cobServices.SelectedIndex = -1 Then Exit Sub
            CommonData.SetServiceCommonData(Me.cobServices.Text, False)
            DACommonSettings.LastConnectedService = Me.cobServices.Text
            DACommonSettings.ConnectToLastConnectedService = Me.CheckBoxConnectByDefault.Checked

            Me.ShowNeededDialog()
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' A message with this number brings the window to the front instead of going to the
        ' default handler.
        If m.Msg = 32769 Then
            User32.BringWindowToTop(Me.Handle)
        Else
            MyBase.WndProc(m)
        End If
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Try
            Application.Exit()
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    Private Sub SelectServiceForm_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        Try
            ' Writing Visible here makes a Show call undo itself whenever HideMe is set or the
            ' list is empty.
            Me.Visible = Not HideMe AndAlso Me.cobServices.Items.Count <> 0
        Catch ex As Exception
            DACommon.DALogReport.WriteLine(ex)
        End Try
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        Try
            CommonData.CustomActions.OpenHelp("service.htm")
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' If the worker is still busy, the data is filled on the calling thread instead, but only when
    ''' the service is running.
    ''' </summary>
    Private Sub SetWCFAndConnectionData()
        If Not bwServiceInfo.IsBusy Then
            bwServiceInfo.RunWorkerAsync()
        ElseIf CType(CommonData.Controller, System.ServiceProcess.ServiceController).Status = ServiceProcess.ServiceControllerStatus.Running Then
            CommonData.SetWCFAndConnectionData()
        End If
    End Sub

    Private Sub bwServiceInfo_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bwServiceInfo.DoWork
        ' This runs on the worker thread and is skipped when the service is not running.
        If CType(CommonData.Controller, System.ServiceProcess.ServiceController).Status = ServiceProcess.ServiceControllerStatus.Running Then
            CommonData.SetWCFAndConnectionData()
        End If
    End Sub

    Private Sub bwServiceInfo_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bwServiceInfo.RunWorkerCompleted
        Try
            ' Errors from DoWork are only logged and never shown to the user.
            If e.Error IsNot Nothing Then DACommon.DALogReport.WriteLine(e.Error)
        Catch ex As Exception
            DACommon.DALogReport.WriteLine(ex)
        End Try
    End Sub
End Class
