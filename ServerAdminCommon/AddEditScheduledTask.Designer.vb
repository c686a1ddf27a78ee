<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddEditScheduledTask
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
        Me.lblName = New System.Windows.Forms.Label
        Me.chkEnabled = New System.Windows.Forms.CheckBox
        Me.txtName = New System.Windows.Forms.TextBox
        Me.btnValidate = New System.Windows.Forms.Button
        Me.lblSchedule = New System.Windows.Forms.Label
        Me.cbSchedules = New System.Windows.Forms.ComboBox
        Me.btnOk = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.lblSQLQuery = New System.Windows.Forms.Label
        Me.SHTB = New UrielGuy.SyntaxHighlightingTextBox.SyntaxHighlightingTextBox
        Me.btnResults = New System.Windows.Forms.Button
        Me.dataGridViewQueryResults = New System.Windows.Forms.DataGridView
        Me.btnHelp = New System.Windows.Forms.Button
        Me.ScheduleActions = New ServerAdminCommon.ScheduleActionsUC
        Me.bwResults = New System.ComponentModel.BackgroundWorker
        Me.txtTimeout = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        CType(Me.dataGridViewQueryResults, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.Location = New System.Drawing.Point(9, 11)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(34, 13)
        Me.lblName.TabIndex = 0
        Me.lblName.Text = "Name"
        '
        'chkEnabled
        '
        Me.chkEnabled.AutoSize = True
        Me.chkEnabled.Location = New System.Drawing.Point(9, 34)
        Me.chkEnabled.Name = "chkEnabled"
        Me.chkEnabled.Size = New System.Drawing.Size(64, 17)
        Me.chkEnabled.TabIndex = 2
        Me.chkEnabled.Text = "Enabled"
        Me.chkEnabled.UseVisualStyleBackColor = True
        '
        'txtName
        '
        Me.txtName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtName.Location = New System.Drawing.Point(92, 7)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(380, 20)
        Me.txtName.TabIndex = 1
        '
        'btnValidate
        '
        Me.btnValidate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnValidate.Image = Global.ServerAdminCommon.My.Resources.Resources.CorrectAlt16
        Me.btnValidate.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnValidate.Location = New System.Drawing.Point(397, 60)
        Me.btnValidate.Name = "btnValidate"
        Me.btnValidate.Size = New System.Drawing.Size(75, 28)
        Me.btnValidate.TabIndex = 7
        Me.btnValidate.Text = "  &Validate"
        Me.btnValidate.UseVisualStyleBackColor = True
        '
        'lblSchedule
        '
        Me.lblSchedule.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblSchedule.AutoSize = True
        Me.lblSchedule.Location = New System.Drawing.Point(9, 339)
        Me.lblSchedule.Name = "lblSchedule"
        Me.lblSchedule.Size = New System.Drawing.Size(50, 13)
        Me.lblSchedule.TabIndex = 10
        Me.lblSchedule.Text = "Schedule"
        '
        'cbSchedules
        '
        Me.cbSchedules.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbSchedules.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSchedules.FormattingEnabled = True
        Me.cbSchedules.Location = New System.Drawing.Point(92, 335)
        Me.cbSchedules.Name = "cbSchedules"
        Me.cbSchedules.Size = New System.Drawing.Size(252, 21)
        Me.cbSchedules.TabIndex = 11
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.Image = Global.ServerAdminCommon.My.Resources.Resources.FloppyDisk16
        Me.btnOk.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnOk.Location = New System.Drawing.Point(313, 369)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(75, 28)
        Me.btnOk.TabIndex = 14
        Me.btnOk.Text = "  &Save"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Image = Global.ServerAdminCommon.My.Resources.Resources.Close16
        Me.btnCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancel.Location = New System.Drawing.Point(397, 369)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 28)
        Me.btnCancel.TabIndex = 15
        Me.btnCancel.Text = "   &Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lblSQLQuery
        '
        Me.lblSQLQuery.AutoSize = True
        Me.lblSQLQuery.Location = New System.Drawing.Point(9, 60)
        Me.lblSQLQuery.Name = "lblSQLQuery"
        Me.lblSQLQuery.Size = New System.Drawing.Size(59, 13)
        Me.lblSQLQuery.TabIndex = 5
        Me.lblSQLQuery.Text = "SQL Query"
        '
        'SHTB
        '
        Me.SHTB.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SHTB.FilterAutoComplete = False
        Me.SHTB.Location = New System.Drawing.Point(92, 60)
        Me.SHTB.MaxUndoRedoSteps = 100
        Me.SHTB.Name = "SHTB"
        Me.SHTB.Size = New System.Drawing.Size(299, 130)
        Me.SHTB.TabIndex = 6
        Me.SHTB.Text = ""
        '
        'btnResults
        '
        Me.btnResults.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnResults.Image = Global.ServerAdminCommon.My.Resources.Resources.Grid16
        Me.btnResults.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnResults.Location = New System.Drawing.Point(397, 91)
        Me.btnResults.Name = "btnResults"
        Me.btnResults.Size = New System.Drawing.Size(75, 28)
        Me.btnResults.TabIndex = 8
        Me.btnResults.Text = "   &Results"
        Me.btnResults.UseVisualStyleBackColor = True
        '
        'dataGridViewQueryResults
        '
        Me.dataGridViewQueryResults.AllowUserToAddRows = False
        Me.dataGridViewQueryResults.AllowUserToDeleteRows = False
        Me.dataGridViewQueryResults.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dataGridViewQueryResults.BackgroundColor = System.Drawing.SystemColors.Control
        Me.dataGridViewQueryResults.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dataGridViewQueryResults.GridColor = System.Drawing.SystemColors.Control
        Me.dataGridViewQueryResults.Location = New System.Drawing.Point(92, 196)
        Me.dataGridViewQueryResults.MultiSelect = False
        Me.dataGridViewQueryResults.Name = "dataGridViewQueryResults"
        Me.dataGridViewQueryResults.ReadOnly = True
        Me.dataGridViewQueryResults.RowHeadersVisible = False
        Me.dataGridViewQueryResults.Size = New System.Drawing.Size(380, 132)
        Me.dataGridViewQueryResults.TabIndex = 9
        '
        'btnHelp
        '
        Me.btnHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnHelp.Image = Global.ServerAdminCommon.My.Resources.Resources.Help16
        Me.btnHelp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnHelp.Location = New System.Drawing.Point(9, 372)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(75, 28)
        Me.btnHelp.TabIndex = 13
        Me.btnHelp.Text = "  &Help"
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'ScheduleActions
        '
        Me.ScheduleActions.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ScheduleActions.Location = New System.Drawing.Point(350, 335)
        Me.ScheduleActions.Name = "ScheduleActions"
        Me.ScheduleActions.ScheduleSys = Nothing
        Me.ScheduleActions.Size = New System.Drawing.Size(122, 28)
        Me.ScheduleActions.TabIndex = 12
        '
        'bwResults
        '
        Me.bwResults.WorkerSupportsCancellation = True
        '
        'txtTimeout
        '
        Me.txtTimeout.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTimeout.Location = New System.Drawing.Point(217, 34)
        Me.txtTimeout.Name = "txtTimeout"
        Me.txtTimeout.Size = New System.Drawing.Size(103, 20)
        Me.txtTimeout.TabIndex = 4
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(93, 37)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(118, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "SQL Timeout (Seconds)"
        '
        'AddEditScheduledTask
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(491, 405)
        Me.Controls.Add(Me.txtTimeout)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.ScheduleActions)
        Me.Controls.Add(Me.dataGridViewQueryResults)
        Me.Controls.Add(Me.btnResults)
        Me.Controls.Add(Me.SHTB)
        Me.Controls.Add(Me.lblSQLQuery)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.cbSchedules)
        Me.Controls.Add(Me.lblSchedule)
        Me.Controls.Add(Me.btnValidate)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.chkEnabled)
        Me.Controls.Add(Me.lblName)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "AddEditScheduledTask"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Add/Edit Task"
        CType(Me.dataGridViewQueryResults, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents lblName As System.Windows.Forms.Label
    Private WithEvents chkEnabled As System.Windows.Forms.CheckBox
    Private WithEvents txtName As System.Windows.Forms.TextBox
    Private WithEvents btnValidate As System.Windows.Forms.Button
    Private WithEvents lblSchedule As System.Windows.Forms.Label
    Private WithEvents cbSchedules As System.Windows.Forms.ComboBox
    Private WithEvents btnOk As System.Windows.Forms.Button
    Private WithEvents btnCancel As System.Windows.Forms.Button
    Private WithEvents lblSQLQuery As System.Windows.Forms.Label
    Private WithEvents SHTB As UrielGuy.SyntaxHighlightingTextBox.SyntaxHighlightingTextBox
    Private WithEvents btnResults As System.Windows.Forms.Button
    Friend WithEvents dataGridViewQueryResults As System.Windows.Forms.DataGridView
    Friend WithEvents ScheduleActions As ScheduleActionsUC
    Private WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents bwResults As System.ComponentModel.BackgroundWorker
    Private WithEvents txtTimeout As System.Windows.Forms.TextBox
    Private WithEvents Label1 As System.Windows.Forms.Label
End Class
