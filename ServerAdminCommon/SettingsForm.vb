''' <summary>
''' Settings window that hosts three user controls on tabs (server/database, email and queue
''' schedule) and loads, checks, saves and tracks changes across them. Load fills each control in
''' turn, validation stops at the first control that fails, and saving follows the same control
''' order. The Save button stays off until a control raises ValueChanged, except on first run. On
''' close, the user must confirm losing changes if the form or any control flags one. Restart and
''' CheckRestartRequired read the refreshed service status to decide whether to restart or start the
''' service.
''' </summary>
Public Class SettingsForm
    Implements IHandleService
#Region "Variables"
    ''' <summary>
    ''' Public change flag that closing also raises when any control reports a change, and clears
    ''' once the user agrees to lose changes.
    ''' </summary>
    Public blnChanged As Boolean
    Protected blnLoadingData As Boolean
    Protected blnWarnedForChanges As Boolean
#End Region
#Region "Form Events"
    Private Sub SettingsForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            SetDefaultFonts(Me)

            If Me.DesignMode Then Exit Sub

            Me.Icon = My.Resources.Settings
            ' The flag is raised only while the server and email controls load; the queue control
            ' loads after it is cleared.
            blnLoadingData = True
            SetFormText()
            serverSettingsUC.LoadData()
            emailSettingsUC.LoadData()
            blnWarnedForChanges = False
            blnLoadingData = False

            ' Outside first run, Save stays disabled until settings_ValueChanged fires.
            btnSave.Enabled = DataAccess.Settings.FirstRun

            checkQueueScheduleUC.LoadData()

        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub
#End Region
#Region "Abstract"
    Public Overridable Sub SetFormText()
        Me.Text = GenerateWindowTitle(ServerForm.Settings)
    End Sub
    Public Overridable Function Valid() As Boolean
        ' Checks run in tab order and return at the first failure. For example, if the email
        ' control is invalid, the Emailing tab is selected, its error is shown, and the queue
        ' control is never checked.
        If Not serverSettingsUC.ValidateControl Then
            tabSettings.SelectedTab = tabPageDatabase
            serverSettingsUC.ShowErrorMessage()
            Return False
        End If
        If Not emailSettingsUC.ValidateControl Then
            tabSettings.SelectedTab = TabPageEmailing
            emailSettingsUC.ShowErrorMessage()
            Return False
        End If
        If Not checkQueueScheduleUC.ValidateControl Then
            tabSettings.SelectedTab = TabPageQueue
            checkQueueScheduleUC.ShowErrorMessage()
            Return False
        End If

        Return True
    End Function
    Public Overridable Sub SaveData()
        serverSettingsUC.SaveData()
        emailSettingsUC.SaveData()
        checkQueueScheduleUC.SaveData()
    End Sub
    Public Sub Restart()
        ' Refresh is needed so that Status reflects the service's current state rather than a
        ' cached one.
        Controller.Refresh()

        If Controller.Status = ServiceProcess.ServiceControllerStatus.Running Then
            CommonData.Controller.Restart()
        ElseIf Controller.Status = ServiceProcess.ServiceControllerStatus.Stopped AndAlso DataAccess.Settings.FirstRun Then
            Controller.Start()
        End If

        DACommon.DACommonSettings.ClearCache()
    End Sub
    Public Overridable Function CheckRestartRequired() As Boolean
        Controller.Refresh()
        ' True only when the service is running and it is either first run or the server control
        ' requires a restart. For example, running, not first run and no restart required gives
        ' False.
        If (Not DataAccess.Settings.FirstRun AndAlso Not serverSettingsUC.RequiresRestart) OrElse Controller.Status <> ServiceProcess.ServiceControllerStatus.Running Then
            Return False
        Else
            Return True
        End If
    End Function
    Public Sub RefreshRegistryKeys()
        Try
            If ServiceInfo IsNot Nothing Then
                ServiceInfo.RefreshRegistryKeys()
            End If
        Catch ex As Exception
            DACommon.DALogReport.WriteLine(ex)
        End Try
    End Sub
#End Region
#Region "Protected"
    ''' <summary>
    ''' Catches and logs any failure, so the caller never sees an exception from Restart.
    ''' </summary>
    Protected Sub RestartAsync()
        Try
            Restart()
        Catch ex As Exception
            DACommon.DALogReport.WriteLine(ex)
        End Try
    End Sub
#End Region
#Region "Control Events"
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Try
            Me.Close()
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub
    Protected Sub SettingsForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            Dim blnChangedTmp As Boolean = False
            ' The Else branch runs when this form or any of the three controls reports a change.
            If Not blnChanged AndAlso Not serverSettingsUC.blnChanged AndAlso _
                Not emailSettingsUC.blnChanged AndAlso Not checkQueueScheduleUC.blnChanged Then
            Else
                blnChangedTmp = True
                blnChanged = True
            End If

            ' Starts from any cancellation already requested, so answering Yes never undoes an
            ' earlier cancel; only No forces one.
            Dim oldVal As Boolean = e.Cancel

            If blnChangedTmp Then
                blnWarnedForChanges = True
                If MessageBox.Show("Are you sure you want to lose your changes?", "Confirm Cancel", _
                    MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) _
                    = Windows.Forms.DialogResult.No Then

                    oldVal = True
                Else
                    ' Clearing all flags means a repeated close attempt will not prompt again.
                    blnChanged = False
                    serverSettingsUC.blnChanged = False
                    emailSettingsUC.blnChanged = False
                    checkQueueScheduleUC.blnChanged = False
                End If
            Else
                blnWarnedForChanges = False
            End If

            e.Cancel = oldVal
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub
    Private Sub SettingsForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            ' Exit ends the whole process, not just this form, when the app was opened only for
            ' settings or on first run.
            If ApplicationStarter.OpenSettingsForm OrElse DataAccess.Settings.FirstRun Then Environment.Exit(0)
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub
#End Region
#Region "IHandleService"
    Public Sub ServiceStarted() Implements IHandleService.ServiceStarted
    End Sub
    Public Sub ServiceStopped() Implements IHandleService.ServiceStopped
    End Sub
    Public Sub ServiceStatusChanged(ByVal state As String) Implements IHandleService.ServiceStatusChanged
    End Sub
#End Region
#Region "Virtual"
    Protected Overridable Sub btnHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHelp.Click
    End Sub
    ''' <summary>
    ''' A change in any of the three controls enables Save.
    ''' </summary>
    Protected Overridable Sub settings_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles serverSettingsUC.ValueChanged, checkQueueScheduleUC.ValueChanged, emailSettingsUC.ValueChanged
        Try
            btnSave.Enabled = True
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub
#End Region
End Class
