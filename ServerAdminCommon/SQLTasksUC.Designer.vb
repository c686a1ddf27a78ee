<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SQLTasksUC
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.lblScheduledTasks = New System.Windows.Forms.Label()
        Me.BackgroundWorkerProcessSQLJobs = New System.ComponentModel.BackgroundWorker()
        Me.ListViewSQLTasks = New HelperLibrary.ListViewEx()
        Me.ColumnHeaderName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderEnabled = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderIsBuiltIn = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderSchedule = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderScheduleType = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderLastRun = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderNextRun = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderDescription = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.cmsSQLTask = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.EnabledToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ProcessNowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RefreshToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TimerRegisterCallback = New System.Windows.Forms.Timer(Me.components)
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.btnEdit = New System.Windows.Forms.Button()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.btnProcessNow = New System.Windows.Forms.Button()
        Me.btnNew = New System.Windows.Forms.Button()
        Me.ssSqlTask = New ServerAdminCommon.StatusStripServerUC()
        Me.cmsSQLTask.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblScheduledTasks
        '
        Me.lblScheduledTasks.AutoSize = True
        Me.lblScheduledTasks.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblScheduledTasks.Location = New System.Drawing.Point(3, 0)
        Me.lblScheduledTasks.Name = "lblScheduledTasks"
        Me.lblScheduledTasks.Size = New System.Drawing.Size(125, 13)
        Me.lblScheduledTasks.TabIndex = 0
        Me.lblScheduledTasks.Text = "Scheduled SQL Tasks"
        '
        'BackgroundWorkerProcessSQLJobs
        '
        Me.BackgroundWorkerProcessSQLJobs.WorkerSupportsCancellation = True
        '
        'ListViewSQLTasks
        '
        Me.ListViewSQLTasks.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListViewSQLTasks.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeaderName, Me.ColumnHeaderEnabled, Me.ColumnHeaderIsBuiltIn, Me.ColumnHeaderSchedule, Me.ColumnHeaderScheduleType, Me.ColumnHeaderLastRun, Me.ColumnHeaderNextRun, Me.ColumnHeaderDescription})
        Me.ListViewSQLTasks.ContextMenuStrip = Me.cmsSQLTask
        Me.ListViewSQLTasks.FullRowSelect = True
        Me.ListViewSQLTasks.HideSelection = False
        Me.ListViewSQLTasks.Location = New System.Drawing.Point(3, 16)
        Me.ListViewSQLTasks.MultiSelect = False
        Me.ListViewSQLTasks.Name = "ListViewSQLTasks"
        Me.ListViewSQLTasks.OwnerDraw = True
        Me.ListViewSQLTasks.ShowItemToolTips = True
        Me.ListViewSQLTasks.Size = New System.Drawing.Size(854, 480)
        Me.ListViewSQLTasks.SortColumn = 0
        Me.ListViewSQLTasks.TabIndex = 1
        Me.ListViewSQLTasks.UseCompatibleStateImageBehavior = False
        Me.ListViewSQLTasks.UseStylishHeader = True
        Me.ListViewSQLTasks.View = System.Windows.Forms.View.Details
        '
        'ColumnHeaderName
        '
        Me.ColumnHeaderName.Text = "Name"
        Me.ColumnHeaderName.Width = 170
        '
        'ColumnHeaderEnabled
        '
        Me.ColumnHeaderEnabled.Text = "Enabled"
        Me.ColumnHeaderEnabled.Width = 65
        '
        'ColumnHeaderIsBuiltIn
        '
        Me.ColumnHeaderIsBuiltIn.Text = "System Task"
        Me.ColumnHeaderIsBuiltIn.Width = 105
        '
        'ColumnHeaderSchedule
        '
        Me.ColumnHeaderSchedule.Text = "Schedule Name"
        Me.ColumnHeaderSchedule.Width = 126
        '
        'ColumnHeaderScheduleType
        '
        Me.ColumnHeaderScheduleType.Text = "Schedule Type"
        Me.ColumnHeaderScheduleType.Width = 98
        '
        'ColumnHeaderLastRun
        '
        Me.ColumnHeaderLastRun.Text = "Last Run At"
        Me.ColumnHeaderLastRun.Width = 145
        '
        'ColumnHeaderNextRun
        '
        Me.ColumnHeaderNextRun.Text = "Next Run at"
        Me.ColumnHeaderNextRun.Width = 145
        '
        'ColumnHeaderDescription
        '
        Me.ColumnHeaderDescription.Text = "Description"
        Me.ColumnHeaderDescription.Width = 150
        '
        'cmsSQLTask
        '
        Me.cmsSQLTask.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EnabledToolStripMenuItem, Me.NewToolStripMenuItem, Me.EditToolStripMenuItem, Me.DeleteToolStripMenuItem, Me.ProcessNowToolStripMenuItem, Me.RefreshToolStripMenuItem})
        Me.cmsSQLTask.Name = "cmsSQLTask"
        Me.cmsSQLTask.Size = New System.Drawing.Size(136, 136)
        '
        'EnabledToolStripMenuItem
        '
        Me.EnabledToolStripMenuItem.Checked = True
        Me.EnabledToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.EnabledToolStripMenuItem.Name = "EnabledToolStripMenuItem"
        Me.EnabledToolStripMenuItem.Size = New System.Drawing.Size(135, 22)
        Me.EnabledToolStripMenuItem.Text = "Enabled"
        '
        'NewToolStripMenuItem
        '
        Me.NewToolStripMenuItem.Image = My.Resources.SQLAdd16
        Me.NewToolStripMenuItem.Name = "NewToolStripMenuItem"
        Me.NewToolStripMenuItem.Size = New System.Drawing.Size(135, 22)
        Me.NewToolStripMenuItem.Text = "&New"
        '
        'EditToolStripMenuItem
        '
        Me.EditToolStripMenuItem.Image = My.Resources.SQL16
        Me.EditToolStripMenuItem.Name = "EditToolStripMenuItem"
        Me.EditToolStripMenuItem.Size = New System.Drawing.Size(135, 22)
        Me.EditToolStripMenuItem.Text = "&Edit"
        '
        'DeleteToolStripMenuItem
        '
        Me.DeleteToolStripMenuItem.Image = My.Resources.SQLDelete16
        Me.DeleteToolStripMenuItem.Name = "DeleteToolStripMenuItem"
        Me.DeleteToolStripMenuItem.Size = New System.Drawing.Size(135, 22)
        Me.DeleteToolStripMenuItem.Text = "&Delete"
        '
        'ProcessNowToolStripMenuItem
        '
        Me.ProcessNowToolStripMenuItem.Image = My.Resources.SQLExe16
        Me.ProcessNowToolStripMenuItem.Name = "ProcessNowToolStripMenuItem"
        Me.ProcessNowToolStripMenuItem.Size = New System.Drawing.Size(135, 22)
        Me.ProcessNowToolStripMenuItem.Text = "&Process Now"
        '
        'RefreshToolStripMenuItem
        '
        Me.RefreshToolStripMenuItem.Image = My.Resources.SQLRefresh16
        Me.RefreshToolStripMenuItem.Name = "RefreshToolStripMenuItem"
        Me.RefreshToolStripMenuItem.Size = New System.Drawing.Size(135, 22)
        Me.RefreshToolStripMenuItem.Text = "&Refresh"
        '
        'TimerRegisterCallback
        '
        Me.TimerRegisterCallback.Enabled = True
        Me.TimerRegisterCallback.Interval = 1000
        '
        'btnHelp
        '
        Me.btnHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnHelp.Image = My.Resources.Help16
        Me.btnHelp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnHelp.Location = New System.Drawing.Point(3, 502)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(78, 28)
        Me.btnHelp.TabIndex = 2
        Me.btnHelp.Text = "    &Help"
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'btnRefresh
        '
        Me.btnRefresh.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRefresh.Image = My.Resources.SQLRefresh16
        Me.btnRefresh.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnRefresh.Location = New System.Drawing.Point(777, 502)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(80, 28)
        Me.btnRefresh.TabIndex = 7
        Me.btnRefresh.Text = "    &Refresh"
        Me.btnRefresh.UseVisualStyleBackColor = True
        '
        'btnEdit
        '
        Me.btnEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEdit.Image = My.Resources.SQL16
        Me.btnEdit.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEdit.Location = New System.Drawing.Point(496, 502)
        Me.btnEdit.Name = "btnEdit"
        Me.btnEdit.Size = New System.Drawing.Size(80, 28)
        Me.btnEdit.TabIndex = 4
        Me.btnEdit.Text = "&Edit"
        Me.btnEdit.UseVisualStyleBackColor = True
        '
        'btnDelete
        '
        Me.btnDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelete.Image = My.Resources.SQLDelete16
        Me.btnDelete.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDelete.Location = New System.Drawing.Point(583, 502)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(80, 28)
        Me.btnDelete.TabIndex = 5
        Me.btnDelete.Text = "   &Delete"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'btnProcessNow
        '
        Me.btnProcessNow.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnProcessNow.Image = My.Resources.SQLExe16
        Me.btnProcessNow.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnProcessNow.Location = New System.Drawing.Point(670, 502)
        Me.btnProcessNow.Name = "btnProcessNow"
        Me.btnProcessNow.Size = New System.Drawing.Size(100, 28)
        Me.btnProcessNow.TabIndex = 6
        Me.btnProcessNow.Text = "     &Process Now"
        Me.btnProcessNow.UseVisualStyleBackColor = True
        '
        'btnNew
        '
        Me.btnNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnNew.Image = My.Resources.SQLAdd16
        Me.btnNew.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnNew.Location = New System.Drawing.Point(409, 502)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(80, 28)
        Me.btnNew.TabIndex = 3
        Me.btnNew.Text = "&New"
        Me.btnNew.UseVisualStyleBackColor = True
        '
        'ssSqlTask
        '
        Me.ssSqlTask.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ssSqlTask.Location = New System.Drawing.Point(0, 536)
        Me.ssSqlTask.Name = "ssSqlTask"
        Me.ssSqlTask.Size = New System.Drawing.Size(860, 24)
        Me.ssSqlTask.TabIndex = 8
        '
        'SQLTasksUC
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.ssSqlTask)
        Me.Controls.Add(Me.btnRefresh)
        Me.Controls.Add(Me.ListViewSQLTasks)
        Me.Controls.Add(Me.btnEdit)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.btnProcessNow)
        Me.Controls.Add(Me.btnNew)
        Me.Controls.Add(Me.lblScheduledTasks)
        Me.Name = "SQLTasksUC"
        Me.Size = New System.Drawing.Size(860, 560)
        Me.cmsSQLTask.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected WithEvents lblScheduledTasks As System.Windows.Forms.Label
    Friend WithEvents ListViewSQLTasks As HelperLibrary.ListViewEx
    Friend WithEvents btnNew As System.Windows.Forms.Button
    Friend WithEvents btnProcessNow As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents btnEdit As System.Windows.Forms.Button
    Friend WithEvents ColumnHeaderName As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderLastRun As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderNextRun As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderSchedule As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnRefresh As System.Windows.Forms.Button
    Private WithEvents BackgroundWorkerProcessSQLJobs As System.ComponentModel.BackgroundWorker
    Friend WithEvents ssSqlTask As StatusStripServerUC
    Friend WithEvents ColumnHeaderScheduleType As ColumnHeader
    Friend WithEvents ColumnHeaderEnabled As ColumnHeader
    Private WithEvents TimerRegisterCallback As Timer
    Friend WithEvents ColumnHeaderDescription As ColumnHeader
    Friend WithEvents cmsSQLTask As ContextMenuStrip
    Friend WithEvents NewToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents EditToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DeleteToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ProcessNowToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents RefreshToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents EnabledToolStripMenuItem As ToolStripMenuItem
    Private WithEvents btnHelp As Button
    Friend WithEvents ColumnHeaderIsBuiltIn As ColumnHeader
End Class
