Partial Class LogForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer = Nothing

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim TreeListViewItemCollectionComparer1 As System.Windows.Forms.TreeListViewItemCollection.TreeListViewItemCollectionComparer = New System.Windows.Forms.TreeListViewItemCollection.TreeListViewItemCollectionComparer
        Me.btnClearLog = New System.Windows.Forms.Button
        Me.cmsLog = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.copyErrorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CopyDetailsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ilSmall = New System.Windows.Forms.ImageList(Me.components)
        Me.btnRefresh = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.dtpFrom = New System.Windows.Forms.DateTimePicker
        Me.dtpTo = New System.Windows.Forms.DateTimePicker
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.ButtonExport = New System.Windows.Forms.Button
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.SaveFileDialogCSV = New System.Windows.Forms.SaveFileDialog
        Me.btnHelp = New System.Windows.Forms.Button
        Me.cbLogHeaderType = New HelperLibrary.AdvComboBox
        Me.tvLog = New System.Windows.Forms.TreeListView
        Me.columnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.columnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.columnHeader3 = New System.Windows.Forms.ColumnHeader
        Me.columnHeader4 = New System.Windows.Forms.ColumnHeader
        Me.columnHeader5 = New System.Windows.Forms.ColumnHeader
        Me.columnHeader6 = New System.Windows.Forms.ColumnHeader
        Me.chkEnableLogType = New System.Windows.Forms.CheckBox
        Me.btnClose = New System.Windows.Forms.Button
        Me.cmsLog.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnClearLog
        '
        Me.btnClearLog.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClearLog.Enabled = False
        Me.btnClearLog.Image = Global.ServerAdminCommon.My.Resources.Resources.DocDel16
        Me.btnClearLog.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnClearLog.Location = New System.Drawing.Point(621, 463)
        Me.btnClearLog.Name = "btnClearLog"
        Me.btnClearLog.Size = New System.Drawing.Size(86, 28)
        Me.btnClearLog.TabIndex = 11
        Me.btnClearLog.Text = "    Clear &Log"
        Me.btnClearLog.UseVisualStyleBackColor = True
        '
        'cmsLog
        '
        Me.cmsLog.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.copyErrorToolStripMenuItem, Me.CopyDetailsToolStripMenuItem})
        Me.cmsLog.Name = "cmsUser"
        Me.cmsLog.Size = New System.Drawing.Size(153, 70)
        '
        'copyErrorToolStripMenuItem
        '
        Me.copyErrorToolStripMenuItem.Image = Global.ServerAdminCommon.My.Resources.Resources.Doc16
        Me.copyErrorToolStripMenuItem.Name = "copyErrorToolStripMenuItem"
        Me.copyErrorToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.copyErrorToolStripMenuItem.Text = "View &Message"
        '
        'CopyDetailsToolStripMenuItem
        '
        Me.CopyDetailsToolStripMenuItem.Image = Global.ServerAdminCommon.My.Resources.Resources.Doc16
        Me.CopyDetailsToolStripMenuItem.Name = "CopyDetailsToolStripMenuItem"
        Me.CopyDetailsToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.CopyDetailsToolStripMenuItem.Text = "View &Details"
        '
        'ilSmall
        '
        Me.ilSmall.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ilSmall.ImageSize = New System.Drawing.Size(16, 16)
        Me.ilSmall.TransparentColor = System.Drawing.Color.Transparent
        '
        'btnRefresh
        '
        Me.btnRefresh.Enabled = False
        Me.btnRefresh.Image = Global.ServerAdminCommon.My.Resources.Resources.RefreshAlt16
        Me.btnRefresh.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnRefresh.Location = New System.Drawing.Point(500, 8)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(86, 28)
        Me.btnRefresh.TabIndex = 6
        Me.btnRefresh.Text = "    &Refresh"
        Me.btnRefresh.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(217, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(55, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Log From:"
        '
        'dtpFrom
        '
        Me.dtpFrom.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFrom.Location = New System.Drawing.Point(278, 12)
        Me.dtpFrom.Name = "dtpFrom"
        Me.dtpFrom.Size = New System.Drawing.Size(88, 20)
        Me.dtpFrom.TabIndex = 3
        '
        'dtpTo
        '
        Me.dtpTo.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpTo.Location = New System.Drawing.Point(406, 12)
        Me.dtpTo.Name = "dtpTo"
        Me.dtpTo.Size = New System.Drawing.Size(88, 20)
        Me.dtpTo.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(377, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(23, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "To:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(9, 15)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(55, 13)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Log Type:"
        '
        'ButtonExport
        '
        Me.ButtonExport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonExport.Enabled = False
        Me.ButtonExport.Image = Global.ServerAdminCommon.My.Resources.Resources.GridExprot16
        Me.ButtonExport.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonExport.Location = New System.Drawing.Point(529, 463)
        Me.ButtonExport.Name = "ButtonExport"
        Me.ButtonExport.Size = New System.Drawing.Size(86, 28)
        Me.ButtonExport.TabIndex = 10
        Me.ButtonExport.Text = "&Export"
        Me.ButtonExport.UseVisualStyleBackColor = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 500)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(811, 22)
        Me.StatusStrip1.TabIndex = 13
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'SaveFileDialogCSV
        '
        Me.SaveFileDialogCSV.DefaultExt = "csv"
        Me.SaveFileDialogCSV.Filter = "CSV (Comma delimited)|*.csv"
        Me.SaveFileDialogCSV.Title = "Export Database Log"
        '
        'btnHelp
        '
        Me.btnHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnHelp.Image = Global.ServerAdminCommon.My.Resources.Resources.Help16
        Me.btnHelp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnHelp.Location = New System.Drawing.Point(12, 463)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(86, 28)
        Me.btnHelp.TabIndex = 9
        Me.btnHelp.Text = "&Help"
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'cbLogHeaderType
        '
        Me.cbLogHeaderType.BorderItemColor = System.Drawing.SystemColors.Window
        Me.cbLogHeaderType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cbLogHeaderType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbLogHeaderType.FormattingEnabled = True
        Me.cbLogHeaderType.Location = New System.Drawing.Point(73, 12)
        Me.cbLogHeaderType.Name = "cbLogHeaderType"
        Me.cbLogHeaderType.SelectedItemName = Nothing
        Me.cbLogHeaderType.SelectedItemTag = Nothing
        Me.cbLogHeaderType.Size = New System.Drawing.Size(136, 21)
        Me.cbLogHeaderType.TabIndex = 1
        '
        'tvLog
        '
        Me.tvLog.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tvLog.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.columnHeader1, Me.columnHeader2, Me.columnHeader3, Me.columnHeader4, Me.columnHeader5, Me.columnHeader6})
        TreeListViewItemCollectionComparer1.Column = 0
        TreeListViewItemCollectionComparer1.SortOrder = System.Windows.Forms.SortOrder.None
        Me.tvLog.Comparer = TreeListViewItemCollectionComparer1
        Me.tvLog.ContextMenuStrip = Me.cmsLog
        Me.tvLog.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.tvLog.HideSelection = False
        Me.tvLog.Location = New System.Drawing.Point(12, 41)
        Me.tvLog.MultiSelect = False
        Me.tvLog.Name = "tvLog"
        Me.tvLog.OwnerDraw = True
        Me.tvLog.ShowItemToolTips = True
        Me.tvLog.Size = New System.Drawing.Size(787, 416)
        Me.tvLog.SmallImageList = Me.ilSmall
        Me.tvLog.SortColumn = 0
        Me.tvLog.Sorting = System.Windows.Forms.SortOrder.None
        Me.tvLog.TabIndex = 8
        Me.tvLog.UseCompatibleStateImageBehavior = False
        Me.tvLog.UseStylishHeader = True
        '
        'columnHeader1
        '
        Me.columnHeader1.Text = "Date"
        Me.columnHeader1.Width = 200
        '
        'columnHeader2
        '
        Me.columnHeader2.Text = "Name"
        Me.columnHeader2.Width = 200
        '
        'columnHeader3
        '
        Me.columnHeader3.Text = "Type"
        Me.columnHeader3.Width = 180
        '
        'columnHeader4
        '
        Me.columnHeader4.Text = "Status"
        Me.columnHeader4.Width = 80
        '
        'columnHeader5
        '
        Me.columnHeader5.Text = "Message"
        Me.columnHeader5.Width = 200
        '
        'columnHeader6
        '
        Me.columnHeader6.Text = "Details"
        Me.columnHeader6.Width = 250
        '
        'chkEnableLogType
        '
        Me.chkEnableLogType.AutoSize = True
        Me.chkEnableLogType.Enabled = False
        Me.chkEnableLogType.Location = New System.Drawing.Point(592, 12)
        Me.chkEnableLogType.Name = "chkEnableLogType"
        Me.chkEnableLogType.Size = New System.Drawing.Size(105, 17)
        Me.chkEnableLogType.TabIndex = 7
        Me.chkEnableLogType.Text = "Enable Log Type"
        Me.chkEnableLogType.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Image = Global.ServerAdminCommon.My.Resources.Resources.Close16
        Me.btnClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnClose.Location = New System.Drawing.Point(713, 463)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(86, 28)
        Me.btnClose.TabIndex = 12
        Me.btnClose.Text = "&Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'LogForm
        '
        Me.AcceptButton = Me.btnRefresh
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(811, 522)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.chkEnableLogType)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.cbLogHeaderType)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.dtpTo)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.dtpFrom)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ButtonExport)
        Me.Controls.Add(Me.tvLog)
        Me.Controls.Add(Me.btnRefresh)
        Me.Controls.Add(Me.btnClearLog)
        Me.MinimumSize = New System.Drawing.Size(800, 556)
        Me.Name = "LogForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Log"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.cmsLog.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected WithEvents cbLogHeaderType As HelperLibrary.AdvComboBox
    Protected WithEvents btnClearLog As System.Windows.Forms.Button
    Protected WithEvents tvLog As System.Windows.Forms.TreeListView
    Protected WithEvents columnHeader1 As System.Windows.Forms.ColumnHeader
    Protected WithEvents columnHeader2 As System.Windows.Forms.ColumnHeader
    Protected WithEvents columnHeader3 As System.Windows.Forms.ColumnHeader
    Protected WithEvents columnHeader4 As System.Windows.Forms.ColumnHeader
    Protected WithEvents columnHeader5 As System.Windows.Forms.ColumnHeader
    Protected WithEvents columnHeader6 As System.Windows.Forms.ColumnHeader
    Protected WithEvents btnRefresh As System.Windows.Forms.Button
    Protected WithEvents cmsLog As System.Windows.Forms.ContextMenuStrip
    Protected WithEvents copyErrorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents Label1 As System.Windows.Forms.Label
    Protected WithEvents dtpFrom As System.Windows.Forms.DateTimePicker
    Protected WithEvents dtpTo As System.Windows.Forms.DateTimePicker
    Protected WithEvents Label2 As System.Windows.Forms.Label
    Protected WithEvents Label3 As System.Windows.Forms.Label
    Protected WithEvents ilSmall As System.Windows.Forms.ImageList
    Protected WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Protected WithEvents ButtonExport As System.Windows.Forms.Button
    Protected WithEvents SaveFileDialogCSV As System.Windows.Forms.SaveFileDialog
    Protected WithEvents btnHelp As System.Windows.Forms.Button
    Protected WithEvents chkEnableLogType As System.Windows.Forms.CheckBox
    Protected WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents CopyDetailsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
