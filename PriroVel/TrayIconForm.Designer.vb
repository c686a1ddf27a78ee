<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TrayIconForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.NotifyIconApplication = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ContextMenuStripNotificationArea = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.TitleToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemDBLogTray = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemAdminLogTray = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemServiceLogTray = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItemSettingsTray = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparatorSettings = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItemSelectServiceTray = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemStartServicerTray = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemStopServiceTray = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemRestartServiceTray = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemServiceControlPanel = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparatorService = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItemOpenTray = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemOpenAppFolder = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemExitTray = New System.Windows.Forms.ToolStripMenuItem()
        Me.TimerCheckServiceState = New System.Windows.Forms.Timer(Me.components)
        Me.BackgroundWorkerRestartService = New System.ComponentModel.BackgroundWorker()
        Me.ServiceControllerService = New HelperLibrary.AdvServiceController()
        Me.ContextMenuStripNotificationArea.SuspendLayout()
        Me.SuspendLayout()
        '
        'NotifyIconApplication
        '
        Me.NotifyIconApplication.ContextMenuStrip = Me.ContextMenuStripNotificationArea
        Me.NotifyIconApplication.Visible = True
        '
        'ContextMenuStripNotificationArea
        '
        Me.ContextMenuStripNotificationArea.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TitleToolStripMenuItem, Me.ToolStripMenuItemDBLogTray, Me.ToolStripMenuItemAdminLogTray, Me.ToolStripMenuItemServiceLogTray, Me.ToolStripSeparator1, Me.ToolStripMenuItemSettingsTray, Me.ToolStripSeparatorSettings, Me.ToolStripMenuItemSelectServiceTray, Me.ToolStripMenuItemStartServicerTray, Me.ToolStripMenuItemStopServiceTray, Me.ToolStripMenuItemRestartServiceTray, Me.ToolStripMenuItemServiceControlPanel, Me.ToolStripSeparatorService, Me.ToolStripMenuItemOpenTray, Me.ToolStripMenuItemOpenAppFolder, Me.HelpToolStripMenuItem, Me.ToolStripMenuItemExitTray})
        Me.ContextMenuStripNotificationArea.Name = "ContextMenuStripNotificationArea"
        Me.ContextMenuStripNotificationArea.Size = New System.Drawing.Size(177, 352)
        '
        'TitleToolStripMenuItem
        '
        Me.TitleToolStripMenuItem.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.TitleToolStripMenuItem.Name = "TitleToolStripMenuItem"
        Me.TitleToolStripMenuItem.Size = New System.Drawing.Size(176, 22)
        Me.TitleToolStripMenuItem.Text = "Title"
        '
        'ToolStripMenuItemDBLogTray
        '
        Me.ToolStripMenuItemDBLogTray.Name = "ToolStripMenuItemDBLogTray"
        Me.ToolStripMenuItemDBLogTray.Size = New System.Drawing.Size(176, 22)
        Me.ToolStripMenuItemDBLogTray.Text = "&Active Log"
        '
        'ToolStripMenuItemAdminLogTray
        '
        Me.ToolStripMenuItemAdminLogTray.Name = "ToolStripMenuItemAdminLogTray"
        Me.ToolStripMenuItemAdminLogTray.Size = New System.Drawing.Size(176, 22)
        Me.ToolStripMenuItemAdminLogTray.Text = "A&dmin Log"
        '
        'ToolStripMenuItemServiceLogTray
        '
        Me.ToolStripMenuItemServiceLogTray.Name = "ToolStripMenuItemServiceLogTray"
        Me.ToolStripMenuItemServiceLogTray.Size = New System.Drawing.Size(176, 22)
        Me.ToolStripMenuItemServiceLogTray.Text = "S&ervice Log"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(173, 6)
        '
        'ToolStripMenuItemSettingsTray
        '
        Me.ToolStripMenuItemSettingsTray.Name = "ToolStripMenuItemSettingsTray"
        Me.ToolStripMenuItemSettingsTray.Size = New System.Drawing.Size(176, 22)
        Me.ToolStripMenuItemSettingsTray.Text = "&Settings"
        '
        'ToolStripSeparatorSettings
        '
        Me.ToolStripSeparatorSettings.Name = "ToolStripSeparatorSettings"
        Me.ToolStripSeparatorSettings.Size = New System.Drawing.Size(173, 6)
        '
        'ToolStripMenuItemSelectServiceTray
        '
        Me.ToolStripMenuItemSelectServiceTray.Name = "ToolStripMenuItemSelectServiceTray"
        Me.ToolStripMenuItemSelectServiceTray.Size = New System.Drawing.Size(176, 22)
        Me.ToolStripMenuItemSelectServiceTray.Text = "Installed Instances"
        '
        'ToolStripMenuItemStartServicerTray
        '
        Me.ToolStripMenuItemStartServicerTray.Enabled = False
        Me.ToolStripMenuItemStartServicerTray.Name = "ToolStripMenuItemStartServicerTray"
        Me.ToolStripMenuItemStartServicerTray.Size = New System.Drawing.Size(176, 22)
        Me.ToolStripMenuItemStartServicerTray.Text = "S&tart Service"
        '
        'ToolStripMenuItemStopServiceTray
        '
        Me.ToolStripMenuItemStopServiceTray.Enabled = False
        Me.ToolStripMenuItemStopServiceTray.Name = "ToolStripMenuItemStopServiceTray"
        Me.ToolStripMenuItemStopServiceTray.Size = New System.Drawing.Size(176, 22)
        Me.ToolStripMenuItemStopServiceTray.Text = "Sto&p Service"
        '
        'ToolStripMenuItemRestartServiceTray
        '
        Me.ToolStripMenuItemRestartServiceTray.Enabled = False
        Me.ToolStripMenuItemRestartServiceTray.Name = "ToolStripMenuItemRestartServiceTray"
        Me.ToolStripMenuItemRestartServiceTray.Size = New System.Drawing.Size(176, 22)
        Me.ToolStripMenuItemRestartServiceTray.Text = "&Restart Service"
        '
        'ToolStripMenuItemServiceControlPanel
        '
        Me.ToolStripMenuItemServiceControlPanel.Name = "ToolStripMenuItemServiceControlPanel"
        Me.ToolStripMenuItemServiceControlPanel.Size = New System.Drawing.Size(176, 22)
        Me.ToolStripMenuItemServiceControlPanel.Text = "Service Control &Panel"
        '
        'ToolStripSeparatorService
        '
        Me.ToolStripSeparatorService.Name = "ToolStripSeparatorService"
        Me.ToolStripSeparatorService.Size = New System.Drawing.Size(173, 6)
        '
        'ToolStripMenuItemOpenTray
        '
        Me.ToolStripMenuItemOpenTray.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.ToolStripMenuItemOpenTray.Name = "ToolStripMenuItemOpenTray"
        Me.ToolStripMenuItemOpenTray.Size = New System.Drawing.Size(176, 22)
        Me.ToolStripMenuItemOpenTray.Text = "&Open"
        '
        'ToolStripMenuItemOpenAppFolder
        '
        Me.ToolStripMenuItemOpenAppFolder.Name = "ToolStripMenuItemOpenAppFolder"
        Me.ToolStripMenuItemOpenAppFolder.Size = New System.Drawing.Size(176, 22)
        Me.ToolStripMenuItemOpenAppFolder.Text = "Open App Folder"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(176, 22)
        Me.HelpToolStripMenuItem.Text = "&Help"
        '
        'ToolStripMenuItemExitTray
        '
        Me.ToolStripMenuItemExitTray.Name = "ToolStripMenuItemExitTray"
        Me.ToolStripMenuItemExitTray.Size = New System.Drawing.Size(176, 22)
        Me.ToolStripMenuItemExitTray.Text = "&Exit"
        '
        'TimerCheckServiceState
        '
        Me.TimerCheckServiceState.Enabled = True
        Me.TimerCheckServiceState.Interval = 1000
        '
        'BackgroundWorkerRestartService
        '
        Me.BackgroundWorkerRestartService.WorkerSupportsCancellation = True
        '
        'ServiceControllerService
        '
        Me.ServiceControllerService.ServiceStartupType = HelperLibrary.ServiceStartupType.Automatic
        '
        'TrayIconForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 264)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "TrayIconForm"
        Me.Text = "TrayIconForm"
        Me.ContextMenuStripNotificationArea.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Protected WithEvents ContextMenuStripNotificationArea As System.Windows.Forms.ContextMenuStrip
    Private WithEvents ToolStripMenuItemDBLogTray As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents ToolStripMenuItemAdminLogTray As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents ToolStripMenuItemServiceLogTray As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents ToolStripMenuItemSettingsTray As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents ToolStripSeparatorSettings As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItemSelectServiceTray As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents ToolStripMenuItemStartServicerTray As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents ToolStripMenuItemStopServiceTray As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents ToolStripMenuItemRestartServiceTray As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents ToolStripMenuItemServiceControlPanel As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents ToolStripSeparatorService As System.Windows.Forms.ToolStripSeparator
    Private WithEvents ToolStripMenuItemOpenTray As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents ToolStripMenuItemExitTray As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents NotifyIconApplication As System.Windows.Forms.NotifyIcon
    Private WithEvents TimerCheckServiceState As System.Windows.Forms.Timer
    Private WithEvents ServiceControllerService As HelperLibrary.AdvServiceController
    Private WithEvents BackgroundWorkerRestartService As System.ComponentModel.BackgroundWorker
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemOpenAppFolder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TitleToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
