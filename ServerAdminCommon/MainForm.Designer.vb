<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.TimerCheckService = New System.Windows.Forms.Timer(Me.components)
        Me.TabControlMain = New System.Windows.Forms.TabControl()
        Me.tabPageDispatch = New System.Windows.Forms.TabPage()
        Me.tabPageSQLTasks = New System.Windows.Forms.TabPage()
        Me.SqlTasksUCObj = New ServerAdminCommon.SQLTasksUC()
        Me.mainMenu = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemOpenApp = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ServiceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemSelectService = New System.Windows.Forms.ToolStripMenuItem()
        Me.StartServiceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StopServiceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RestartServiceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ServiceControlPanelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ManagementToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SettingsToolStripSubMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PrintersToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EDISitesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SchedulesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LogToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.viewDBLogToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemOpenAdminLog = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemViewServiceLog = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BackgroundWorkerRestartService = New System.ComponentModel.BackgroundWorker()
        Me.bwServiceInfo = New System.ComponentModel.BackgroundWorker()
        Me.bwCheckService = New System.ComponentModel.BackgroundWorker()
        Me.LabelSuperDebugMode = New System.Windows.Forms.Label()
        Me.ContinousImportSitesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabControlMain.SuspendLayout()
        Me.tabPageSQLTasks.SuspendLayout()
        Me.mainMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'TimerCheckService
        '
        Me.TimerCheckService.Interval = 1000
        '
        'TabControlMain
        '
        Me.TabControlMain.Controls.Add(Me.tabPageDispatch)
        Me.TabControlMain.Controls.Add(Me.tabPageSQLTasks)
        Me.TabControlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlMain.Location = New System.Drawing.Point(0, 24)
        Me.TabControlMain.Name = "TabControlMain"
        Me.TabControlMain.SelectedIndex = 0
        Me.TabControlMain.Size = New System.Drawing.Size(872, 640)
        Me.TabControlMain.TabIndex = 0
        '
        'tabPageDispatch
        '
        Me.tabPageDispatch.Location = New System.Drawing.Point(4, 22)
        Me.tabPageDispatch.Name = "tabPageDispatch"
        Me.tabPageDispatch.Padding = New System.Windows.Forms.Padding(3)
        Me.tabPageDispatch.Size = New System.Drawing.Size(864, 614)
        Me.tabPageDispatch.TabIndex = 0
        Me.tabPageDispatch.Text = "Dispatch"
        Me.tabPageDispatch.UseVisualStyleBackColor = True
        '
        'tabPageSQLTasks
        '
        Me.tabPageSQLTasks.Controls.Add(Me.SqlTasksUCObj)
        Me.tabPageSQLTasks.Location = New System.Drawing.Point(4, 22)
        Me.tabPageSQLTasks.Name = "tabPageSQLTasks"
        Me.tabPageSQLTasks.Padding = New System.Windows.Forms.Padding(3)
        Me.tabPageSQLTasks.Size = New System.Drawing.Size(864, 614)
        Me.tabPageSQLTasks.TabIndex = 1
        Me.tabPageSQLTasks.Text = "SQL Tasks"
        Me.tabPageSQLTasks.UseVisualStyleBackColor = True
        '
        'SqlTasksUCObj
        '
        Me.SqlTasksUCObj.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SqlTasksUCObj.Location = New System.Drawing.Point(3, 3)
        Me.SqlTasksUCObj.Name = "SqlTasksUCObj"
        Me.SqlTasksUCObj.Size = New System.Drawing.Size(858, 608)
        Me.SqlTasksUCObj.TabIndex = 0
        '
        'mainMenu
        '
        Me.mainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.ServiceToolStripMenuItem, Me.ManagementToolStripMenuItem, Me.LogToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.mainMenu.Location = New System.Drawing.Point(0, 0)
        Me.mainMenu.Name = "mainMenu"
        Me.mainMenu.Size = New System.Drawing.Size(872, 24)
        Me.mainMenu.TabIndex = 1
        Me.mainMenu.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemOpenApp, Me.ToolStripSeparator1, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(35, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'ToolStripMenuItemOpenApp
        '
        Me.ToolStripMenuItemOpenApp.Image = Global.ServerAdminCommon.My.Resources.Resources.Folder16
        Me.ToolStripMenuItemOpenApp.Name = "ToolStripMenuItemOpenApp"
        Me.ToolStripMenuItemOpenApp.Size = New System.Drawing.Size(155, 22)
        Me.ToolStripMenuItemOpenApp.Text = "Open App Folder"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(152, 6)
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Image = Global.ServerAdminCommon.My.Resources.Resources.Exit16
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(155, 22)
        Me.ExitToolStripMenuItem.Text = "&Exit"
        '
        'ServiceToolStripMenuItem
        '
        Me.ServiceToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemSelectService, Me.StartServiceToolStripMenuItem, Me.StopServiceToolStripMenuItem, Me.RestartServiceToolStripMenuItem, Me.ServiceControlPanelToolStripMenuItem})
        Me.ServiceToolStripMenuItem.Name = "ServiceToolStripMenuItem"
        Me.ServiceToolStripMenuItem.Size = New System.Drawing.Size(54, 20)
        Me.ServiceToolStripMenuItem.Text = "Service"
        '
        'ToolStripMenuItemSelectService
        '
        Me.ToolStripMenuItemSelectService.Image = Global.ServerAdminCommon.My.Resources.Resources.ServiceAlt16
        Me.ToolStripMenuItemSelectService.Name = "ToolStripMenuItemSelectService"
        Me.ToolStripMenuItemSelectService.Size = New System.Drawing.Size(195, 22)
        Me.ToolStripMenuItemSelectService.Text = "Se&lect Service"
        '
        'StartServiceToolStripMenuItem
        '
        Me.StartServiceToolStripMenuItem.Image = CType(resources.GetObject("StartServiceToolStripMenuItem.Image"), System.Drawing.Image)
        Me.StartServiceToolStripMenuItem.Name = "StartServiceToolStripMenuItem"
        Me.StartServiceToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F5
        Me.StartServiceToolStripMenuItem.Size = New System.Drawing.Size(195, 22)
        Me.StartServiceToolStripMenuItem.Text = "S&tart Service"
        '
        'StopServiceToolStripMenuItem
        '
        Me.StopServiceToolStripMenuItem.Image = CType(resources.GetObject("StopServiceToolStripMenuItem.Image"), System.Drawing.Image)
        Me.StopServiceToolStripMenuItem.Name = "StopServiceToolStripMenuItem"
        Me.StopServiceToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F6
        Me.StopServiceToolStripMenuItem.Size = New System.Drawing.Size(195, 22)
        Me.StopServiceToolStripMenuItem.Text = "Sto&p Service"
        '
        'RestartServiceToolStripMenuItem
        '
        Me.RestartServiceToolStripMenuItem.Image = CType(resources.GetObject("RestartServiceToolStripMenuItem.Image"), System.Drawing.Image)
        Me.RestartServiceToolStripMenuItem.Name = "RestartServiceToolStripMenuItem"
        Me.RestartServiceToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F7
        Me.RestartServiceToolStripMenuItem.Size = New System.Drawing.Size(195, 22)
        Me.RestartServiceToolStripMenuItem.Text = "&Restart Service"
        '
        'ServiceControlPanelToolStripMenuItem
        '
        Me.ServiceControlPanelToolStripMenuItem.Image = CType(resources.GetObject("ServiceControlPanelToolStripMenuItem.Image"), System.Drawing.Image)
        Me.ServiceControlPanelToolStripMenuItem.Name = "ServiceControlPanelToolStripMenuItem"
        Me.ServiceControlPanelToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F8
        Me.ServiceControlPanelToolStripMenuItem.Size = New System.Drawing.Size(195, 22)
        Me.ServiceControlPanelToolStripMenuItem.Text = "&Service Control Panel"
        '
        'ManagementToolStripMenuItem
        '
        Me.ManagementToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SettingsToolStripSubMenuItem, Me.PrintersToolStripMenuItem, Me.EDISitesToolStripMenuItem, Me.ContinousImportSitesToolStripMenuItem, Me.SchedulesToolStripMenuItem})
        Me.ManagementToolStripMenuItem.Name = "ManagementToolStripMenuItem"
        Me.ManagementToolStripMenuItem.Size = New System.Drawing.Size(81, 20)
        Me.ManagementToolStripMenuItem.Text = "Management"
        '
        'SettingsToolStripSubMenuItem
        '
        Me.SettingsToolStripSubMenuItem.Image = CType(resources.GetObject("SettingsToolStripSubMenuItem.Image"), System.Drawing.Image)
        Me.SettingsToolStripSubMenuItem.Name = "SettingsToolStripSubMenuItem"
        Me.SettingsToolStripSubMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.SettingsToolStripSubMenuItem.Size = New System.Drawing.Size(219, 22)
        Me.SettingsToolStripSubMenuItem.Text = "&Settings"
        '
        'PrintersToolStripMenuItem
        '
        Me.PrintersToolStripMenuItem.Image = CType(resources.GetObject("PrintersToolStripMenuItem.Image"), System.Drawing.Image)
        Me.PrintersToolStripMenuItem.Name = "PrintersToolStripMenuItem"
        Me.PrintersToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.P), System.Windows.Forms.Keys)
        Me.PrintersToolStripMenuItem.Size = New System.Drawing.Size(219, 22)
        Me.PrintersToolStripMenuItem.Text = "&Printers"
        '
        'EDISitesToolStripMenuItem
        '
        Me.EDISitesToolStripMenuItem.Image = CType(resources.GetObject("EDISitesToolStripMenuItem.Image"), System.Drawing.Image)
        Me.EDISitesToolStripMenuItem.Name = "EDISitesToolStripMenuItem"
        Me.EDISitesToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.E), System.Windows.Forms.Keys)
        Me.EDISitesToolStripMenuItem.Size = New System.Drawing.Size(219, 22)
        Me.EDISitesToolStripMenuItem.Text = "&EDISites"
        '
        'SchedulesToolStripMenuItem
        '
        Me.SchedulesToolStripMenuItem.Image = CType(resources.GetObject("SchedulesToolStripMenuItem.Image"), System.Drawing.Image)
        Me.SchedulesToolStripMenuItem.Name = "SchedulesToolStripMenuItem"
        Me.SchedulesToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.H), System.Windows.Forms.Keys)
        Me.SchedulesToolStripMenuItem.Size = New System.Drawing.Size(219, 22)
        Me.SchedulesToolStripMenuItem.Text = "Sc&hedules"
        '
        'LogToolStripMenuItem
        '
        Me.LogToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.viewDBLogToolStripMenuItem, Me.ToolStripMenuItemOpenAdminLog, Me.ToolStripMenuItemViewServiceLog})
        Me.LogToolStripMenuItem.Name = "LogToolStripMenuItem"
        Me.LogToolStripMenuItem.Size = New System.Drawing.Size(36, 20)
        Me.LogToolStripMenuItem.Text = "Log"
        '
        'viewDBLogToolStripMenuItem
        '
        Me.viewDBLogToolStripMenuItem.Image = CType(resources.GetObject("viewDBLogToolStripMenuItem.Image"), System.Drawing.Image)
        Me.viewDBLogToolStripMenuItem.Name = "viewDBLogToolStripMenuItem"
        Me.viewDBLogToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F9
        Me.viewDBLogToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.viewDBLogToolStripMenuItem.Text = "View &Active Log"
        '
        'ToolStripMenuItemOpenAdminLog
        '
        Me.ToolStripMenuItemOpenAdminLog.Image = CType(resources.GetObject("ToolStripMenuItemOpenAdminLog.Image"), System.Drawing.Image)
        Me.ToolStripMenuItemOpenAdminLog.Name = "ToolStripMenuItemOpenAdminLog"
        Me.ToolStripMenuItemOpenAdminLog.ShortcutKeys = System.Windows.Forms.Keys.F10
        Me.ToolStripMenuItemOpenAdminLog.Size = New System.Drawing.Size(179, 22)
        Me.ToolStripMenuItemOpenAdminLog.Text = "View A&dmin Log"
        '
        'ToolStripMenuItemViewServiceLog
        '
        Me.ToolStripMenuItemViewServiceLog.Image = CType(resources.GetObject("ToolStripMenuItemViewServiceLog.Image"), System.Drawing.Image)
        Me.ToolStripMenuItemViewServiceLog.Name = "ToolStripMenuItemViewServiceLog"
        Me.ToolStripMenuItemViewServiceLog.ShortcutKeys = System.Windows.Forms.Keys.F11
        Me.ToolStripMenuItemViewServiceLog.Size = New System.Drawing.Size(179, 22)
        Me.ToolStripMenuItemViewServiceLog.Text = "View &Service Log"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HelpToolStripMenuItem1, Me.AboutToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(40, 20)
        Me.HelpToolStripMenuItem.Text = "Help"
        '
        'HelpToolStripMenuItem1
        '
        Me.HelpToolStripMenuItem1.Image = Global.ServerAdminCommon.My.Resources.Resources.Help16
        Me.HelpToolStripMenuItem1.Name = "HelpToolStripMenuItem1"
        Me.HelpToolStripMenuItem1.ShortcutKeys = System.Windows.Forms.Keys.F1
        Me.HelpToolStripMenuItem1.Size = New System.Drawing.Size(114, 22)
        Me.HelpToolStripMenuItem1.Text = "&Help"
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Image = CType(resources.GetObject("AboutToolStripMenuItem.Image"), System.Drawing.Image)
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(114, 22)
        Me.AboutToolStripMenuItem.Text = "&About"
        '
        'BackgroundWorkerRestartService
        '
        Me.BackgroundWorkerRestartService.WorkerSupportsCancellation = True
        '
        'bwServiceInfo
        '
        Me.bwServiceInfo.WorkerSupportsCancellation = True
        '
        'bwCheckService
        '
        Me.bwCheckService.WorkerSupportsCancellation = True
        '
        'LabelSuperDebugMode
        '
        Me.LabelSuperDebugMode.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelSuperDebugMode.AutoSize = True
        Me.LabelSuperDebugMode.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.LabelSuperDebugMode.Location = New System.Drawing.Point(786, 28)
        Me.LabelSuperDebugMode.Name = "LabelSuperDebugMode"
        Me.LabelSuperDebugMode.Size = New System.Drawing.Size(77, 13)
        Me.LabelSuperDebugMode.TabIndex = 2
        Me.LabelSuperDebugMode.Text = "Debug Mode"
        Me.LabelSuperDebugMode.Visible = False
        '
        'ContinousImportSitesToolStripMenuItem
        '
        Me.ContinousImportSitesToolStripMenuItem.Image = Global.ServerAdminCommon.My.Resources.Resources.ServerWithNote32
        Me.ContinousImportSitesToolStripMenuItem.Name = "ContinousImportSitesToolStripMenuItem"
        Me.ContinousImportSitesToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.I), System.Windows.Forms.Keys)
        Me.ContinousImportSitesToolStripMenuItem.Size = New System.Drawing.Size(219, 22)
        Me.ContinousImportSitesToolStripMenuItem.Text = "Continous &Import Sites"
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(872, 664)
        Me.Controls.Add(Me.LabelSuperDebugMode)
        Me.Controls.Add(Me.TabControlMain)
        Me.Controls.Add(Me.mainMenu)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MainMenuStrip = Me.mainMenu
        Me.MaximizeBox = False
        Me.Name = "MainForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "MainForm"
        Me.TabControlMain.ResumeLayout(False)
        Me.tabPageSQLTasks.ResumeLayout(False)
        Me.mainMenu.ResumeLayout(False)
        Me.mainMenu.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected WithEvents TabControlMain As System.Windows.Forms.TabControl
    Protected WithEvents tabPageDispatch As System.Windows.Forms.TabPage
    Protected WithEvents ServiceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents StartServiceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents StopServiceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents RestartServiceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents ServiceControlPanelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents mainMenu As System.Windows.Forms.MenuStrip
    Protected WithEvents LogToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents viewDBLogToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents ToolStripMenuItemOpenAdminLog As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents ManagementToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents SettingsToolStripSubMenuItem As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents PrintersToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents EDISitesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents SchedulesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents TimerCheckService As System.Windows.Forms.Timer
    Private WithEvents SqlTasksUCObj As SQLTasksUC
    Private WithEvents ToolStripMenuItemViewServiceLog As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents BackgroundWorkerRestartService As System.ComponentModel.BackgroundWorker
    Friend WithEvents ToolStripMenuItemSelectService As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents tabPageSQLTasks As System.Windows.Forms.TabPage
    Friend WithEvents ToolStripMenuItemOpenApp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Protected WithEvents bwServiceInfo As System.ComponentModel.BackgroundWorker
    Protected WithEvents bwCheckService As System.ComponentModel.BackgroundWorker
    Private WithEvents LabelSuperDebugMode As System.Windows.Forms.Label
    Protected WithEvents ContinousImportSitesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
