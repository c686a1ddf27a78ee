<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DispatchQueueUC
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
        Me.components = New System.ComponentModel.Container
        Me.LabelCurrentlyProcessJob = New System.Windows.Forms.Label
        Me.LabelListneningPort = New System.Windows.Forms.Label
        Me.LabelUnprocessedJobs = New System.Windows.Forms.Label
        Me.LabelProcessedJobs = New System.Windows.Forms.Label
        Me.ContextMenuStripDispatchJobs = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItemReprocessJob = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItemViewMessage = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItemViewStatusMessage = New System.Windows.Forms.ToolStripMenuItem
        Me.PanelSearch = New System.Windows.Forms.Panel
        Me.btnHelp2 = New System.Windows.Forms.Button
        Me.GroupBoxSearch = New System.Windows.Forms.GroupBox
        Me.FlowLayoutPanelSearch = New System.Windows.Forms.FlowLayoutPanel
        Me.PanelDates = New System.Windows.Forms.Panel
        Me.DateTimePickerToDate = New System.Windows.Forms.DateTimePicker
        Me.LabelToDate = New System.Windows.Forms.Label
        Me.DateTimePickerFromDate = New System.Windows.Forms.DateTimePicker
        Me.LabelFromDates = New System.Windows.Forms.Label
        Me.PanelType = New System.Windows.Forms.Panel
        Me.ComboBoxType = New System.Windows.Forms.ComboBox
        Me.LabelType = New System.Windows.Forms.Label
        Me.PanelCriteria = New System.Windows.Forms.Panel
        Me.CheckBoxShowUnprocessed = New System.Windows.Forms.CheckBox
        Me.CheckBoxShowInProcess = New System.Windows.Forms.CheckBox
        Me.CheckBoxShowCancelled = New System.Windows.Forms.CheckBox
        Me.ButtonRefresh = New System.Windows.Forms.Button
        Me.CheckBoxShowCompleted = New System.Windows.Forms.CheckBox
        Me.CheckBoxShowAssigned = New System.Windows.Forms.CheckBox
        Me.CheckBoxShowErrored = New System.Windows.Forms.CheckBox
        Me.BackgroundWorkerRefreshJobs = New System.ComponentModel.BackgroundWorker
        Me.TimerProcessingJobs = New System.Windows.Forms.Timer(Me.components)
        Me.TimerRegisterCallback = New System.Windows.Forms.Timer(Me.components)
        Me.TabControlJobs = New System.Windows.Forms.TabControl
        Me.TabPageUnprocessed = New System.Windows.Forms.TabPage
        Me.FlowLayoutPanelUnprocessed = New System.Windows.Forms.FlowLayoutPanel
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.ListViewCurrentlyProcessJob = New HelperLibrary.ListViewEx
        Me.ListViewUnprocessedJobs = New HelperLibrary.ListViewEx
        Me.PanelCheckQueue = New System.Windows.Forms.Panel
        Me.btnHelp = New System.Windows.Forms.Button
        Me.ButtonCheckQueue = New System.Windows.Forms.Button
        Me.TabPageProcessed = New System.Windows.Forms.TabPage
        Me.ListViewProcessedJobs = New HelperLibrary.ListViewEx
        Me.ssDispatchQueue = New ServerAdminCommon.StatusStripServerUC
        Me.ContextMenuStripDispatchJobs.SuspendLayout()
        Me.PanelSearch.SuspendLayout()
        Me.GroupBoxSearch.SuspendLayout()
        Me.FlowLayoutPanelSearch.SuspendLayout()
        Me.PanelDates.SuspendLayout()
        Me.PanelType.SuspendLayout()
        Me.PanelCriteria.SuspendLayout()
        Me.TabControlJobs.SuspendLayout()
        Me.TabPageUnprocessed.SuspendLayout()
        Me.FlowLayoutPanelUnprocessed.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.PanelCheckQueue.SuspendLayout()
        Me.TabPageProcessed.SuspendLayout()
        Me.SuspendLayout()
        '
        'LabelCurrentlyProcessJob
        '
        Me.LabelCurrentlyProcessJob.AutoSize = True
        Me.LabelCurrentlyProcessJob.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.LabelCurrentlyProcessJob.Location = New System.Drawing.Point(0, 0)
        Me.LabelCurrentlyProcessJob.Name = "LabelCurrentlyProcessJob"
        Me.LabelCurrentlyProcessJob.Size = New System.Drawing.Size(147, 13)
        Me.LabelCurrentlyProcessJob.TabIndex = 1
        Me.LabelCurrentlyProcessJob.Text = "Currently Processing Job"
        '
        'LabelListneningPort
        '
        Me.LabelListneningPort.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelListneningPort.AutoSize = True
        Me.LabelListneningPort.Location = New System.Drawing.Point(707, 0)
        Me.LabelListneningPort.Margin = New System.Windows.Forms.Padding(0)
        Me.LabelListneningPort.Name = "LabelListneningPort"
        Me.LabelListneningPort.Size = New System.Drawing.Size(95, 13)
        Me.LabelListneningPort.TabIndex = 0
        Me.LabelListneningPort.Text = "Listening Port: {0}"
        '
        'LabelUnprocessedJobs
        '
        Me.LabelUnprocessedJobs.AutoSize = True
        Me.LabelUnprocessedJobs.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.LabelUnprocessedJobs.Location = New System.Drawing.Point(3, 128)
        Me.LabelUnprocessedJobs.Name = "LabelUnprocessedJobs"
        Me.LabelUnprocessedJobs.Size = New System.Drawing.Size(109, 13)
        Me.LabelUnprocessedJobs.TabIndex = 3
        Me.LabelUnprocessedJobs.Text = "Unprocessed Jobs"
        '
        'LabelProcessedJobs
        '
        Me.LabelProcessedJobs.AutoSize = True
        Me.LabelProcessedJobs.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.LabelProcessedJobs.Location = New System.Drawing.Point(3, 3)
        Me.LabelProcessedJobs.Name = "LabelProcessedJobs"
        Me.LabelProcessedJobs.Size = New System.Drawing.Size(94, 13)
        Me.LabelProcessedJobs.TabIndex = 0
        Me.LabelProcessedJobs.Text = "Processed Jobs"
        '
        'ContextMenuStripDispatchJobs
        '
        Me.ContextMenuStripDispatchJobs.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemReprocessJob, Me.ToolStripMenuItemViewMessage, Me.ToolStripMenuItemViewStatusMessage})
        Me.ContextMenuStripDispatchJobs.Name = "ContextMenuStripDispatchJobs"
        Me.ContextMenuStripDispatchJobs.Size = New System.Drawing.Size(184, 70)
        '
        'ToolStripMenuItemReprocessJob
        '
        Me.ToolStripMenuItemReprocessJob.Image = Global.ServerAdminCommon.My.Resources.Resources.Service16
        Me.ToolStripMenuItemReprocessJob.Name = "ToolStripMenuItemReprocessJob"
        Me.ToolStripMenuItemReprocessJob.Size = New System.Drawing.Size(183, 22)
        Me.ToolStripMenuItemReprocessJob.Text = "Reprocess Job"
        '
        'ToolStripMenuItemViewMessage
        '
        Me.ToolStripMenuItemViewMessage.Image = Global.ServerAdminCommon.My.Resources.Resources.Doc16
        Me.ToolStripMenuItemViewMessage.Name = "ToolStripMenuItemViewMessage"
        Me.ToolStripMenuItemViewMessage.Size = New System.Drawing.Size(183, 22)
        Me.ToolStripMenuItemViewMessage.Text = "View Message"
        '
        'ToolStripMenuItemViewStatusMessage
        '
        Me.ToolStripMenuItemViewStatusMessage.Image = Global.ServerAdminCommon.My.Resources.Resources.DocAlt16
        Me.ToolStripMenuItemViewStatusMessage.Name = "ToolStripMenuItemViewStatusMessage"
        Me.ToolStripMenuItemViewStatusMessage.Size = New System.Drawing.Size(183, 22)
        Me.ToolStripMenuItemViewStatusMessage.Text = "View Status Message"
        '
        'PanelSearch
        '
        Me.PanelSearch.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelSearch.Controls.Add(Me.btnHelp2)
        Me.PanelSearch.Controls.Add(Me.GroupBoxSearch)
        Me.PanelSearch.Location = New System.Drawing.Point(3, 440)
        Me.PanelSearch.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelSearch.Name = "PanelSearch"
        Me.PanelSearch.Size = New System.Drawing.Size(846, 132)
        Me.PanelSearch.TabIndex = 2
        '
        'btnHelp2
        '
        Me.btnHelp2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnHelp2.Image = Global.ServerAdminCommon.My.Resources.Resources.Help16
        Me.btnHelp2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnHelp2.Location = New System.Drawing.Point(0, 100)
        Me.btnHelp2.Name = "btnHelp2"
        Me.btnHelp2.Size = New System.Drawing.Size(78, 28)
        Me.btnHelp2.TabIndex = 1
        Me.btnHelp2.Text = "    &Help"
        Me.btnHelp2.UseVisualStyleBackColor = True
        '
        'GroupBoxSearch
        '
        Me.GroupBoxSearch.Controls.Add(Me.FlowLayoutPanelSearch)
        Me.GroupBoxSearch.Location = New System.Drawing.Point(0, 1)
        Me.GroupBoxSearch.Name = "GroupBoxSearch"
        Me.GroupBoxSearch.Size = New System.Drawing.Size(479, 125)
        Me.GroupBoxSearch.TabIndex = 0
        Me.GroupBoxSearch.TabStop = False
        Me.GroupBoxSearch.Text = "Search:"
        '
        'FlowLayoutPanelSearch
        '
        Me.FlowLayoutPanelSearch.Controls.Add(Me.PanelDates)
        Me.FlowLayoutPanelSearch.Controls.Add(Me.PanelType)
        Me.FlowLayoutPanelSearch.Controls.Add(Me.PanelCriteria)
        Me.FlowLayoutPanelSearch.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanelSearch.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.FlowLayoutPanelSearch.Location = New System.Drawing.Point(3, 16)
        Me.FlowLayoutPanelSearch.Margin = New System.Windows.Forms.Padding(0)
        Me.FlowLayoutPanelSearch.Name = "FlowLayoutPanelSearch"
        Me.FlowLayoutPanelSearch.Size = New System.Drawing.Size(473, 106)
        Me.FlowLayoutPanelSearch.TabIndex = 0
        '
        'PanelDates
        '
        Me.PanelDates.Controls.Add(Me.DateTimePickerToDate)
        Me.PanelDates.Controls.Add(Me.LabelToDate)
        Me.PanelDates.Controls.Add(Me.DateTimePickerFromDate)
        Me.PanelDates.Controls.Add(Me.LabelFromDates)
        Me.PanelDates.Location = New System.Drawing.Point(0, 0)
        Me.PanelDates.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelDates.Name = "PanelDates"
        Me.PanelDates.Size = New System.Drawing.Size(480, 23)
        Me.PanelDates.TabIndex = 0
        '
        'DateTimePickerToDate
        '
        Me.DateTimePickerToDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DateTimePickerToDate.Location = New System.Drawing.Point(240, 0)
        Me.DateTimePickerToDate.Name = "DateTimePickerToDate"
        Me.DateTimePickerToDate.Size = New System.Drawing.Size(116, 20)
        Me.DateTimePickerToDate.TabIndex = 3
        '
        'LabelToDate
        '
        Me.LabelToDate.AutoSize = True
        Me.LabelToDate.Location = New System.Drawing.Point(188, 4)
        Me.LabelToDate.Name = "LabelToDate"
        Me.LabelToDate.Size = New System.Drawing.Size(49, 13)
        Me.LabelToDate.TabIndex = 2
        Me.LabelToDate.Text = "To Date:"
        '
        'DateTimePickerFromDate
        '
        Me.DateTimePickerFromDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DateTimePickerFromDate.Location = New System.Drawing.Point(63, 0)
        Me.DateTimePickerFromDate.Name = "DateTimePickerFromDate"
        Me.DateTimePickerFromDate.Size = New System.Drawing.Size(116, 20)
        Me.DateTimePickerFromDate.TabIndex = 1
        '
        'LabelFromDates
        '
        Me.LabelFromDates.AutoSize = True
        Me.LabelFromDates.Location = New System.Drawing.Point(4, 4)
        Me.LabelFromDates.Name = "LabelFromDates"
        Me.LabelFromDates.Size = New System.Drawing.Size(61, 13)
        Me.LabelFromDates.TabIndex = 0
        Me.LabelFromDates.Text = "From Date:"
        '
        'PanelType
        '
        Me.PanelType.Controls.Add(Me.ComboBoxType)
        Me.PanelType.Controls.Add(Me.LabelType)
        Me.PanelType.Location = New System.Drawing.Point(0, 23)
        Me.PanelType.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelType.Name = "PanelType"
        Me.PanelType.Size = New System.Drawing.Size(364, 30)
        Me.PanelType.TabIndex = 5
        '
        'ComboBoxType
        '
        Me.ComboBoxType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxType.FormattingEnabled = True
        Me.ComboBoxType.Location = New System.Drawing.Point(63, 3)
        Me.ComboBoxType.Name = "ComboBoxType"
        Me.ComboBoxType.Size = New System.Drawing.Size(116, 21)
        Me.ComboBoxType.TabIndex = 1
        '
        'LabelType
        '
        Me.LabelType.AutoSize = True
        Me.LabelType.Location = New System.Drawing.Point(4, 6)
        Me.LabelType.Name = "LabelType"
        Me.LabelType.Size = New System.Drawing.Size(35, 13)
        Me.LabelType.TabIndex = 0
        Me.LabelType.Text = "Type:"
        '
        'PanelCriteria
        '
        Me.PanelCriteria.Controls.Add(Me.CheckBoxShowUnprocessed)
        Me.PanelCriteria.Controls.Add(Me.CheckBoxShowInProcess)
        Me.PanelCriteria.Controls.Add(Me.CheckBoxShowCancelled)
        Me.PanelCriteria.Controls.Add(Me.ButtonRefresh)
        Me.PanelCriteria.Controls.Add(Me.CheckBoxShowCompleted)
        Me.PanelCriteria.Controls.Add(Me.CheckBoxShowAssigned)
        Me.PanelCriteria.Controls.Add(Me.CheckBoxShowErrored)
        Me.PanelCriteria.Location = New System.Drawing.Point(0, 53)
        Me.PanelCriteria.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelCriteria.Name = "PanelCriteria"
        Me.PanelCriteria.Size = New System.Drawing.Size(474, 51)
        Me.PanelCriteria.TabIndex = 2
        '
        'CheckBoxShowUnprocessed
        '
        Me.CheckBoxShowUnprocessed.AutoSize = True
        Me.CheckBoxShowUnprocessed.Location = New System.Drawing.Point(126, 4)
        Me.CheckBoxShowUnprocessed.Margin = New System.Windows.Forms.Padding(1)
        Me.CheckBoxShowUnprocessed.Name = "CheckBoxShowUnprocessed"
        Me.CheckBoxShowUnprocessed.Size = New System.Drawing.Size(117, 17)
        Me.CheckBoxShowUnprocessed.TabIndex = 2
        Me.CheckBoxShowUnprocessed.Text = "Show Unprocessed"
        Me.CheckBoxShowUnprocessed.UseVisualStyleBackColor = True
        '
        'CheckBoxShowInProcess
        '
        Me.CheckBoxShowInProcess.AutoSize = True
        Me.CheckBoxShowInProcess.Location = New System.Drawing.Point(256, 4)
        Me.CheckBoxShowInProcess.Margin = New System.Windows.Forms.Padding(1)
        Me.CheckBoxShowInProcess.Name = "CheckBoxShowInProcess"
        Me.CheckBoxShowInProcess.Size = New System.Drawing.Size(105, 17)
        Me.CheckBoxShowInProcess.TabIndex = 4
        Me.CheckBoxShowInProcess.Text = "Show In Process"
        Me.CheckBoxShowInProcess.UseVisualStyleBackColor = True
        '
        'CheckBoxShowCancelled
        '
        Me.CheckBoxShowCancelled.AutoSize = True
        Me.CheckBoxShowCancelled.Location = New System.Drawing.Point(256, 26)
        Me.CheckBoxShowCancelled.Margin = New System.Windows.Forms.Padding(1)
        Me.CheckBoxShowCancelled.Name = "CheckBoxShowCancelled"
        Me.CheckBoxShowCancelled.Size = New System.Drawing.Size(101, 17)
        Me.CheckBoxShowCancelled.TabIndex = 5
        Me.CheckBoxShowCancelled.Text = "Show Cancelled"
        Me.CheckBoxShowCancelled.UseVisualStyleBackColor = True
        '
        'ButtonRefresh
        '
        Me.ButtonRefresh.Image = Global.ServerAdminCommon.My.Resources.Resources.RefreshAlt16
        Me.ButtonRefresh.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonRefresh.Location = New System.Drawing.Point(392, 4)
        Me.ButtonRefresh.Name = "ButtonRefresh"
        Me.ButtonRefresh.Size = New System.Drawing.Size(78, 28)
        Me.ButtonRefresh.TabIndex = 6
        Me.ButtonRefresh.Text = "     &Refresh"
        Me.ButtonRefresh.UseVisualStyleBackColor = True
        '
        'CheckBoxShowCompleted
        '
        Me.CheckBoxShowCompleted.AutoSize = True
        Me.CheckBoxShowCompleted.Location = New System.Drawing.Point(7, 4)
        Me.CheckBoxShowCompleted.Margin = New System.Windows.Forms.Padding(1)
        Me.CheckBoxShowCompleted.Name = "CheckBoxShowCompleted"
        Me.CheckBoxShowCompleted.Size = New System.Drawing.Size(106, 17)
        Me.CheckBoxShowCompleted.TabIndex = 0
        Me.CheckBoxShowCompleted.Text = "Show Completed"
        Me.CheckBoxShowCompleted.UseVisualStyleBackColor = True
        '
        'CheckBoxShowAssigned
        '
        Me.CheckBoxShowAssigned.AutoSize = True
        Me.CheckBoxShowAssigned.Location = New System.Drawing.Point(126, 26)
        Me.CheckBoxShowAssigned.Margin = New System.Windows.Forms.Padding(1)
        Me.CheckBoxShowAssigned.Name = "CheckBoxShowAssigned"
        Me.CheckBoxShowAssigned.Size = New System.Drawing.Size(98, 17)
        Me.CheckBoxShowAssigned.TabIndex = 3
        Me.CheckBoxShowAssigned.Text = "Show Assigned"
        Me.CheckBoxShowAssigned.UseVisualStyleBackColor = True
        '
        'CheckBoxShowErrored
        '
        Me.CheckBoxShowErrored.AutoSize = True
        Me.CheckBoxShowErrored.Location = New System.Drawing.Point(7, 26)
        Me.CheckBoxShowErrored.Margin = New System.Windows.Forms.Padding(1)
        Me.CheckBoxShowErrored.Name = "CheckBoxShowErrored"
        Me.CheckBoxShowErrored.Size = New System.Drawing.Size(91, 17)
        Me.CheckBoxShowErrored.TabIndex = 1
        Me.CheckBoxShowErrored.Text = "Show Errored"
        Me.CheckBoxShowErrored.UseVisualStyleBackColor = True
        '
        'BackgroundWorkerRefreshJobs
        '
        Me.BackgroundWorkerRefreshJobs.WorkerSupportsCancellation = True
        '
        'TimerProcessingJobs
        '
        Me.TimerProcessingJobs.Enabled = True
        Me.TimerProcessingJobs.Interval = 120000
        '
        'TimerRegisterCallback
        '
        Me.TimerRegisterCallback.Enabled = True
        Me.TimerRegisterCallback.Interval = 1000
        '
        'TabControlJobs
        '
        Me.TabControlJobs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControlJobs.Controls.Add(Me.TabPageUnprocessed)
        Me.TabControlJobs.Controls.Add(Me.TabPageProcessed)
        Me.TabControlJobs.Location = New System.Drawing.Point(0, 3)
        Me.TabControlJobs.Name = "TabControlJobs"
        Me.TabControlJobs.SelectedIndex = 0
        Me.TabControlJobs.Size = New System.Drawing.Size(860, 601)
        Me.TabControlJobs.TabIndex = 0
        '
        'TabPageUnprocessed
        '
        Me.TabPageUnprocessed.Controls.Add(Me.FlowLayoutPanelUnprocessed)
        Me.TabPageUnprocessed.Location = New System.Drawing.Point(4, 22)
        Me.TabPageUnprocessed.Name = "TabPageUnprocessed"
        Me.TabPageUnprocessed.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageUnprocessed.Size = New System.Drawing.Size(852, 575)
        Me.TabPageUnprocessed.TabIndex = 0
        Me.TabPageUnprocessed.Text = "Unprocessed"
        Me.TabPageUnprocessed.UseVisualStyleBackColor = True
        '
        'FlowLayoutPanelUnprocessed
        '
        Me.FlowLayoutPanelUnprocessed.Controls.Add(Me.Panel1)
        Me.FlowLayoutPanelUnprocessed.Controls.Add(Me.ListViewCurrentlyProcessJob)
        Me.FlowLayoutPanelUnprocessed.Controls.Add(Me.LabelUnprocessedJobs)
        Me.FlowLayoutPanelUnprocessed.Controls.Add(Me.ListViewUnprocessedJobs)
        Me.FlowLayoutPanelUnprocessed.Controls.Add(Me.PanelCheckQueue)
        Me.FlowLayoutPanelUnprocessed.Dock = System.Windows.Forms.DockStyle.Top
        Me.FlowLayoutPanelUnprocessed.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.FlowLayoutPanelUnprocessed.Location = New System.Drawing.Point(3, 3)
        Me.FlowLayoutPanelUnprocessed.Name = "FlowLayoutPanelUnprocessed"
        Me.FlowLayoutPanelUnprocessed.Size = New System.Drawing.Size(846, 572)
        Me.FlowLayoutPanelUnprocessed.TabIndex = 0
        Me.FlowLayoutPanelUnprocessed.WrapContents = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.LabelCurrentlyProcessJob)
        Me.Panel1.Controls.Add(Me.LabelListneningPort)
        Me.Panel1.Location = New System.Drawing.Point(3, 0)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(840, 16)
        Me.Panel1.TabIndex = 6
        '
        'ListViewCurrentlyProcessJob
        '
        Me.ListViewCurrentlyProcessJob.FullRowSelect = True
        Me.ListViewCurrentlyProcessJob.HideSelection = False
        Me.ListViewCurrentlyProcessJob.Location = New System.Drawing.Point(3, 19)
        Me.ListViewCurrentlyProcessJob.MultiSelect = False
        Me.ListViewCurrentlyProcessJob.Name = "ListViewCurrentlyProcessJob"
        Me.ListViewCurrentlyProcessJob.OwnerDraw = True
        Me.ListViewCurrentlyProcessJob.Size = New System.Drawing.Size(840, 106)
        Me.ListViewCurrentlyProcessJob.SortColumn = 0
        Me.ListViewCurrentlyProcessJob.TabIndex = 2
        Me.ListViewCurrentlyProcessJob.UseCompatibleStateImageBehavior = False
        Me.ListViewCurrentlyProcessJob.UseStylishHeader = True
        Me.ListViewCurrentlyProcessJob.View = System.Windows.Forms.View.Details
        '
        'ListViewUnprocessedJobs
        '
        Me.ListViewUnprocessedJobs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListViewUnprocessedJobs.FullRowSelect = True
        Me.ListViewUnprocessedJobs.HideSelection = False
        Me.ListViewUnprocessedJobs.Location = New System.Drawing.Point(3, 144)
        Me.ListViewUnprocessedJobs.MultiSelect = False
        Me.ListViewUnprocessedJobs.Name = "ListViewUnprocessedJobs"
        Me.ListViewUnprocessedJobs.OwnerDraw = True
        Me.ListViewUnprocessedJobs.Size = New System.Drawing.Size(840, 356)
        Me.ListViewUnprocessedJobs.SortColumn = 0
        Me.ListViewUnprocessedJobs.TabIndex = 4
        Me.ListViewUnprocessedJobs.UseCompatibleStateImageBehavior = False
        Me.ListViewUnprocessedJobs.UseStylishHeader = True
        Me.ListViewUnprocessedJobs.View = System.Windows.Forms.View.Details
        '
        'PanelCheckQueue
        '
        Me.PanelCheckQueue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelCheckQueue.Controls.Add(Me.btnHelp)
        Me.PanelCheckQueue.Controls.Add(Me.ButtonCheckQueue)
        Me.PanelCheckQueue.Location = New System.Drawing.Point(3, 506)
        Me.PanelCheckQueue.Name = "PanelCheckQueue"
        Me.PanelCheckQueue.Size = New System.Drawing.Size(840, 36)
        Me.PanelCheckQueue.TabIndex = 5
        '
        'btnHelp
        '
        Me.btnHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnHelp.Image = Global.ServerAdminCommon.My.Resources.Resources.Help16
        Me.btnHelp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnHelp.Location = New System.Drawing.Point(0, 0)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(78, 28)
        Me.btnHelp.TabIndex = 0
        Me.btnHelp.Text = "    &Help"
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'ButtonCheckQueue
        '
        Me.ButtonCheckQueue.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCheckQueue.Image = Global.ServerAdminCommon.My.Resources.Resources.Check16
        Me.ButtonCheckQueue.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonCheckQueue.Location = New System.Drawing.Point(737, 0)
        Me.ButtonCheckQueue.Name = "ButtonCheckQueue"
        Me.ButtonCheckQueue.Size = New System.Drawing.Size(103, 28)
        Me.ButtonCheckQueue.TabIndex = 1
        Me.ButtonCheckQueue.Text = "     Check &Queue"
        Me.ButtonCheckQueue.UseVisualStyleBackColor = True
        '
        'TabPageProcessed
        '
        Me.TabPageProcessed.Controls.Add(Me.PanelSearch)
        Me.TabPageProcessed.Controls.Add(Me.LabelProcessedJobs)
        Me.TabPageProcessed.Controls.Add(Me.ListViewProcessedJobs)
        Me.TabPageProcessed.Location = New System.Drawing.Point(4, 22)
        Me.TabPageProcessed.Name = "TabPageProcessed"
        Me.TabPageProcessed.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageProcessed.Size = New System.Drawing.Size(852, 575)
        Me.TabPageProcessed.TabIndex = 1
        Me.TabPageProcessed.Text = "Processed"
        Me.TabPageProcessed.UseVisualStyleBackColor = True
        '
        'ListViewProcessedJobs
        '
        Me.ListViewProcessedJobs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListViewProcessedJobs.ContextMenuStrip = Me.ContextMenuStripDispatchJobs
        Me.ListViewProcessedJobs.FullRowSelect = True
        Me.ListViewProcessedJobs.HideSelection = False
        Me.ListViewProcessedJobs.Location = New System.Drawing.Point(3, 19)
        Me.ListViewProcessedJobs.MultiSelect = False
        Me.ListViewProcessedJobs.Name = "ListViewProcessedJobs"
        Me.ListViewProcessedJobs.OwnerDraw = True
        Me.ListViewProcessedJobs.Size = New System.Drawing.Size(846, 418)
        Me.ListViewProcessedJobs.SortColumn = 0
        Me.ListViewProcessedJobs.TabIndex = 1
        Me.ListViewProcessedJobs.UseCompatibleStateImageBehavior = False
        Me.ListViewProcessedJobs.UseStylishHeader = True
        Me.ListViewProcessedJobs.View = System.Windows.Forms.View.Details
        '
        'ssDispatchQueue
        '
        Me.ssDispatchQueue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ssDispatchQueue.Location = New System.Drawing.Point(0, 606)
        Me.ssDispatchQueue.Name = "ssDispatchQueue"
        Me.ssDispatchQueue.Size = New System.Drawing.Size(860, 24)
        Me.ssDispatchQueue.TabIndex = 1
        '
        'DispatchQueueUC
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TabControlJobs)
        Me.Controls.Add(Me.ssDispatchQueue)
        Me.Name = "DispatchQueueUC"
        Me.Size = New System.Drawing.Size(860, 630)
        Me.ContextMenuStripDispatchJobs.ResumeLayout(False)
        Me.PanelSearch.ResumeLayout(False)
        Me.GroupBoxSearch.ResumeLayout(False)
        Me.FlowLayoutPanelSearch.ResumeLayout(False)
        Me.PanelDates.ResumeLayout(False)
        Me.PanelDates.PerformLayout()
        Me.PanelType.ResumeLayout(False)
        Me.PanelType.PerformLayout()
        Me.PanelCriteria.ResumeLayout(False)
        Me.PanelCriteria.PerformLayout()
        Me.TabControlJobs.ResumeLayout(False)
        Me.TabPageUnprocessed.ResumeLayout(False)
        Me.FlowLayoutPanelUnprocessed.ResumeLayout(False)
        Me.FlowLayoutPanelUnprocessed.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.PanelCheckQueue.ResumeLayout(False)
        Me.TabPageProcessed.ResumeLayout(False)
        Me.TabPageProcessed.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Protected WithEvents LabelCurrentlyProcessJob As System.Windows.Forms.Label
    Protected WithEvents LabelUnprocessedJobs As System.Windows.Forms.Label
    Protected WithEvents ListViewUnprocessedJobs As HelperLibrary.ListViewEx
    Protected WithEvents LabelProcessedJobs As System.Windows.Forms.Label
    Protected WithEvents ListViewProcessedJobs As HelperLibrary.ListViewEx
    Protected WithEvents PanelSearch As System.Windows.Forms.Panel
    Protected WithEvents GroupBoxSearch As System.Windows.Forms.GroupBox
    Protected WithEvents FlowLayoutPanelSearch As System.Windows.Forms.FlowLayoutPanel
    Protected WithEvents CheckBoxShowErrored As System.Windows.Forms.CheckBox
    Protected WithEvents CheckBoxShowAssigned As System.Windows.Forms.CheckBox
    Protected WithEvents CheckBoxShowCancelled As System.Windows.Forms.CheckBox
    Protected WithEvents LabelListneningPort As System.Windows.Forms.Label
    Protected WithEvents PanelDates As System.Windows.Forms.Panel
    Protected WithEvents DateTimePickerToDate As System.Windows.Forms.DateTimePicker
    Protected WithEvents LabelToDate As System.Windows.Forms.Label
    Protected WithEvents DateTimePickerFromDate As System.Windows.Forms.DateTimePicker
    Protected WithEvents LabelFromDates As System.Windows.Forms.Label
    Protected WithEvents PanelType As System.Windows.Forms.Panel
    Protected WithEvents ComboBoxType As System.Windows.Forms.ComboBox
    Protected WithEvents LabelType As System.Windows.Forms.Label
    Protected WithEvents CheckBoxShowCompleted As System.Windows.Forms.CheckBox
    Protected WithEvents ContextMenuStripDispatchJobs As System.Windows.Forms.ContextMenuStrip
    Protected WithEvents ToolStripMenuItemReprocessJob As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents ToolStripMenuItemViewMessage As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents ToolStripMenuItemViewStatusMessage As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents ListViewCurrentlyProcessJob As HelperLibrary.ListViewEx
    Protected WithEvents FlowLayoutPanelUnprocessed As System.Windows.Forms.FlowLayoutPanel
    Protected WithEvents ButtonCheckQueue As System.Windows.Forms.Button
    Protected WithEvents PanelCriteria As System.Windows.Forms.Panel
    Protected WithEvents ButtonRefresh As System.Windows.Forms.Button
    Protected WithEvents BackgroundWorkerRefreshJobs As System.ComponentModel.BackgroundWorker
    Protected WithEvents TimerProcessingJobs As System.Windows.Forms.Timer
    Protected WithEvents TimerRegisterCallback As System.Windows.Forms.Timer
    Protected WithEvents ssDispatchQueue As StatusStripServerUC
    Protected WithEvents TabControlJobs As System.Windows.Forms.TabControl
    Protected WithEvents TabPageUnprocessed As System.Windows.Forms.TabPage
    Protected WithEvents TabPageProcessed As System.Windows.Forms.TabPage
    Protected WithEvents PanelCheckQueue As Panel
    Protected WithEvents btnHelp As Button
    Protected WithEvents btnHelp2 As Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Protected WithEvents CheckBoxShowUnprocessed As System.Windows.Forms.CheckBox
    Protected WithEvents CheckBoxShowInProcess As System.Windows.Forms.CheckBox

End Class
