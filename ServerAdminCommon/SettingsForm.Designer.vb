<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SettingsForm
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
        Me.tabSettings = New System.Windows.Forms.TabControl
        Me.tabPageDatabase = New System.Windows.Forms.TabPage
        Me.serverSettingsUC = New ServerAdminCommon.ServerSettingsUC
        Me.TabPageEmailing = New System.Windows.Forms.TabPage
        Me.emailSettingsUC = New ServerAdminCommon.EmailSettingsUC
        Me.TabPageQueue = New System.Windows.Forms.TabPage
        Me.checkQueueScheduleUC = New ServerAdminCommon.CheckQueueScheduleUC
        Me.tabPageAdvanced = New System.Windows.Forms.TabPage
        Me.btnSave = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnHelp = New System.Windows.Forms.Button
        Me.tabSettings.SuspendLayout()
        Me.tabPageDatabase.SuspendLayout()
        Me.TabPageEmailing.SuspendLayout()
        Me.TabPageQueue.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabSettings
        '
        Me.tabSettings.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tabSettings.Controls.Add(Me.tabPageDatabase)
        Me.tabSettings.Controls.Add(Me.TabPageEmailing)
        Me.tabSettings.Controls.Add(Me.TabPageQueue)
        Me.tabSettings.Controls.Add(Me.tabPageAdvanced)
        Me.tabSettings.Location = New System.Drawing.Point(2, 2)
        Me.tabSettings.Name = "tabSettings"
        Me.tabSettings.SelectedIndex = 0
        Me.tabSettings.Size = New System.Drawing.Size(398, 308)
        Me.tabSettings.TabIndex = 0
        '
        'tabPageDatabase
        '
        Me.tabPageDatabase.Controls.Add(Me.serverSettingsUC)
        Me.tabPageDatabase.Location = New System.Drawing.Point(4, 22)
        Me.tabPageDatabase.Name = "tabPageDatabase"
        Me.tabPageDatabase.Padding = New System.Windows.Forms.Padding(3)
        Me.tabPageDatabase.Size = New System.Drawing.Size(390, 282)
        Me.tabPageDatabase.TabIndex = 0
        Me.tabPageDatabase.Text = "Database"
        Me.tabPageDatabase.UseVisualStyleBackColor = True
        '
        'serverSettingsUC
        '
        Me.serverSettingsUC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.serverSettingsUC.Location = New System.Drawing.Point(3, 3)
        Me.serverSettingsUC.Name = "serverSettingsUC"
        Me.serverSettingsUC.RequiresRestart = False
        Me.serverSettingsUC.Size = New System.Drawing.Size(384, 276)
        Me.serverSettingsUC.TabIndex = 0
        '
        'TabPageEmailing
        '
        Me.TabPageEmailing.Controls.Add(Me.emailSettingsUC)
        Me.TabPageEmailing.Location = New System.Drawing.Point(4, 22)
        Me.TabPageEmailing.Name = "TabPageEmailing"
        Me.TabPageEmailing.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageEmailing.Size = New System.Drawing.Size(390, 282)
        Me.TabPageEmailing.TabIndex = 3
        Me.TabPageEmailing.Text = "Email"
        Me.TabPageEmailing.UseVisualStyleBackColor = True
        '
        'emailSettingsUC
        '
        Me.emailSettingsUC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.emailSettingsUC.Location = New System.Drawing.Point(3, 3)
        Me.emailSettingsUC.Name = "emailSettingsUC"
        Me.emailSettingsUC.RequiresRestart = False
        Me.emailSettingsUC.Size = New System.Drawing.Size(384, 276)
        Me.emailSettingsUC.TabIndex = 0
        '
        'TabPageQueue
        '
        Me.TabPageQueue.Controls.Add(Me.checkQueueScheduleUC)
        Me.TabPageQueue.Location = New System.Drawing.Point(4, 22)
        Me.TabPageQueue.Name = "TabPageQueue"
        Me.TabPageQueue.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageQueue.Size = New System.Drawing.Size(390, 282)
        Me.TabPageQueue.TabIndex = 4
        Me.TabPageQueue.Text = "Queue"
        Me.TabPageQueue.UseVisualStyleBackColor = True
        '
        'checkQueueScheduleUC
        '
        Me.checkQueueScheduleUC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.checkQueueScheduleUC.Location = New System.Drawing.Point(3, 3)
        Me.checkQueueScheduleUC.Name = "checkQueueScheduleUC"
        Me.checkQueueScheduleUC.RequiresRestart = False
        Me.checkQueueScheduleUC.Size = New System.Drawing.Size(384, 276)
        Me.checkQueueScheduleUC.TabIndex = 1
        '
        'tabPageAdvanced
        '
        Me.tabPageAdvanced.Location = New System.Drawing.Point(4, 22)
        Me.tabPageAdvanced.Name = "tabPageAdvanced"
        Me.tabPageAdvanced.Size = New System.Drawing.Size(390, 282)
        Me.tabPageAdvanced.TabIndex = 2
        Me.tabPageAdvanced.Text = "Advanced"
        Me.tabPageAdvanced.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave.Image = Global.ServerAdminCommon.My.Resources.Resources.FloppyDisk16
        Me.btnSave.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSave.Location = New System.Drawing.Point(240, 312)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(75, 28)
        Me.btnSave.TabIndex = 1
        Me.btnSave.Text = "  &Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Image = Global.ServerAdminCommon.My.Resources.Resources.Close16
        Me.btnCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancel.Location = New System.Drawing.Point(321, 312)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 28)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "  &Close"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnHelp
        '
        Me.btnHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnHelp.Image = Global.ServerAdminCommon.My.Resources.Resources.Help16
        Me.btnHelp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnHelp.Location = New System.Drawing.Point(6, 312)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(75, 28)
        Me.btnHelp.TabIndex = 3
        Me.btnHelp.Text = "&Help"
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'SettingsForm
        '
        Me.AcceptButton = Me.btnSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(401, 344)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.tabSettings)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SettingsForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Settings"
        Me.tabSettings.ResumeLayout(False)
        Me.tabPageDatabase.ResumeLayout(False)
        Me.TabPageEmailing.ResumeLayout(False)
        Me.TabPageQueue.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Protected WithEvents tabSettings As System.Windows.Forms.TabControl
    Protected WithEvents tabPageAdvanced As System.Windows.Forms.TabPage
    Protected WithEvents btnSave As System.Windows.Forms.Button
    Protected WithEvents serverSettingsUC As ServerSettingsUC
    Protected WithEvents tabPageDatabase As System.Windows.Forms.TabPage
    Protected WithEvents checkQueueScheduleUC As CheckQueueScheduleUC
    Protected WithEvents btnCancel As System.Windows.Forms.Button
    Protected WithEvents btnHelp As System.Windows.Forms.Button
    Protected WithEvents emailSettingsUC As EmailSettingsUC
    Protected WithEvents TabPageEmailing As System.Windows.Forms.TabPage
    Protected WithEvents TabPageQueue As System.Windows.Forms.TabPage
End Class
