<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DefineScheduleForm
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
        Me.lblScheduleName = New System.Windows.Forms.Label()
        Me.txtScheduleName = New System.Windows.Forms.TextBox()
        Me.lblScheduleType = New System.Windows.Forms.Label()
        Me.cbScheduleType = New System.Windows.Forms.ComboBox()
        Me.flowLayoutPanelMain = New System.Windows.Forms.FlowLayoutPanel()
        Me.frequencyUC = New ServerAdminCommon.FrequencyUC()
        Me.dailyFrequencyUC = New ServerAdminCommon.DailyFrequencyUC()
        Me.durationUC = New ServerAdminCommon.DurationUC()
        Me.panelButtons = New System.Windows.Forms.Panel()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.tbSummary = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.separatorOneTime = New System.Windows.Forms.Label()
        Me.lblHeader = New System.Windows.Forms.Label()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.oneTimeOccuranceUC = New ServerAdminCommon.OneTimeOccuranceUC()
        Me.btnTasksinSchedule = New System.Windows.Forms.Button()
        Me.flowLayoutPanelMain.SuspendLayout()
        Me.panelButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblScheduleName
        '
        Me.lblScheduleName.AutoSize = True
        Me.lblScheduleName.Location = New System.Drawing.Point(6, 9)
        Me.lblScheduleName.Name = "lblScheduleName"
        Me.lblScheduleName.Size = New System.Drawing.Size(34, 13)
        Me.lblScheduleName.TabIndex = 0
        Me.lblScheduleName.Text = "Name"
        '
        'txtScheduleName
        '
        Me.txtScheduleName.Location = New System.Drawing.Point(122, 4)
        Me.txtScheduleName.Name = "txtScheduleName"
        Me.txtScheduleName.Size = New System.Drawing.Size(311, 20)
        Me.txtScheduleName.TabIndex = 1
        '
        'lblScheduleType
        '
        Me.lblScheduleType.AutoSize = True
        Me.lblScheduleType.Location = New System.Drawing.Point(6, 37)
        Me.lblScheduleType.Name = "lblScheduleType"
        Me.lblScheduleType.Size = New System.Drawing.Size(77, 13)
        Me.lblScheduleType.TabIndex = 2
        Me.lblScheduleType.Text = "Schedule Type"
        '
        'cbScheduleType
        '
        Me.cbScheduleType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbScheduleType.FormattingEnabled = True
        Me.cbScheduleType.Location = New System.Drawing.Point(122, 32)
        Me.cbScheduleType.Name = "cbScheduleType"
        Me.cbScheduleType.Size = New System.Drawing.Size(311, 21)
        Me.cbScheduleType.TabIndex = 3
        '
        'flowLayoutPanelMain
        '
        Me.flowLayoutPanelMain.AutoSize = True
        Me.flowLayoutPanelMain.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.flowLayoutPanelMain.Controls.Add(Me.frequencyUC)
        Me.flowLayoutPanelMain.Controls.Add(Me.dailyFrequencyUC)
        Me.flowLayoutPanelMain.Controls.Add(Me.durationUC)
        Me.flowLayoutPanelMain.Controls.Add(Me.panelButtons)
        Me.flowLayoutPanelMain.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.flowLayoutPanelMain.Location = New System.Drawing.Point(0, 108)
        Me.flowLayoutPanelMain.Name = "flowLayoutPanelMain"
        Me.flowLayoutPanelMain.Size = New System.Drawing.Size(624, 562)
        Me.flowLayoutPanelMain.TabIndex = 5
        '
        'frequencyUC
        '
        Me.frequencyUC.AutoSize = True
        Me.frequencyUC.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.frequencyUC.FrequencyType = HelperLibrary.ScheduleEngine.ScheduleRecurrentType.None
        Me.frequencyUC.Location = New System.Drawing.Point(3, 3)
        Me.frequencyUC.Name = "frequencyUC"
        Me.frequencyUC.Size = New System.Drawing.Size(611, 242)
        Me.frequencyUC.TabIndex = 0
        '
        'dailyFrequencyUC
        '
        Me.dailyFrequencyUC.Location = New System.Drawing.Point(3, 251)
        Me.dailyFrequencyUC.Name = "dailyFrequencyUC"
        Me.dailyFrequencyUC.Size = New System.Drawing.Size(610, 109)
        Me.dailyFrequencyUC.TabIndex = 1
        '
        'durationUC
        '
        Me.durationUC.Location = New System.Drawing.Point(3, 366)
        Me.durationUC.Name = "durationUC"
        Me.durationUC.Size = New System.Drawing.Size(615, 71)
        Me.durationUC.TabIndex = 2
        '
        'panelButtons
        '
        Me.panelButtons.Controls.Add(Me.btnHelp)
        Me.panelButtons.Controls.Add(Me.tbSummary)
        Me.panelButtons.Controls.Add(Me.Label1)
        Me.panelButtons.Controls.Add(Me.separatorOneTime)
        Me.panelButtons.Controls.Add(Me.lblHeader)
        Me.panelButtons.Controls.Add(Me.btnOk)
        Me.panelButtons.Controls.Add(Me.btnCancel)
        Me.panelButtons.Location = New System.Drawing.Point(3, 443)
        Me.panelButtons.Name = "panelButtons"
        Me.panelButtons.Size = New System.Drawing.Size(618, 116)
        Me.panelButtons.TabIndex = 3
        '
        'btnHelp
        '
        Me.btnHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnHelp.Image = Global.ServerAdminCommon.My.Resources.Resources.Help16
        Me.btnHelp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnHelp.Location = New System.Drawing.Point(3, 85)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(75, 28)
        Me.btnHelp.TabIndex = 12
        Me.btnHelp.Text = "  &Help"
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'tbSummary
        '
        Me.tbSummary.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbSummary.Location = New System.Drawing.Point(75, 20)
        Me.tbSummary.Multiline = True
        Me.tbSummary.Name = "tbSummary"
        Me.tbSummary.ReadOnly = True
        Me.tbSummary.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tbSummary.Size = New System.Drawing.Size(516, 59)
        Me.tbSummary.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 35)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(60, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Description"
        '
        'separatorOneTime
        '
        Me.separatorOneTime.AutoSize = True
        Me.separatorOneTime.Enabled = False
        Me.separatorOneTime.ForeColor = System.Drawing.SystemColors.ButtonShadow
        Me.separatorOneTime.Location = New System.Drawing.Point(56, 3)
        Me.separatorOneTime.Name = "separatorOneTime"
        Me.separatorOneTime.Size = New System.Drawing.Size(535, 13)
        Me.separatorOneTime.TabIndex = 1
        Me.separatorOneTime.Text = "________________________________________________________________________________________"
        '
        'lblHeader
        '
        Me.lblHeader.AutoSize = True
        Me.lblHeader.Location = New System.Drawing.Point(4, 7)
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.Size = New System.Drawing.Size(51, 13)
        Me.lblHeader.TabIndex = 0
        Me.lblHeader.Text = "Summary"
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.Image = Global.ServerAdminCommon.My.Resources.Resources.FloppyDisk16
        Me.btnOk.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnOk.Location = New System.Drawing.Point(455, 85)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(75, 28)
        Me.btnOk.TabIndex = 4
        Me.btnOk.Text = "&Save"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Image = Global.ServerAdminCommon.My.Resources.Resources.Close16
        Me.btnCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancel.Location = New System.Drawing.Point(536, 85)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 28)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "  &Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'oneTimeOccuranceUC
        '
        Me.oneTimeOccuranceUC.Location = New System.Drawing.Point(-1, 59)
        Me.oneTimeOccuranceUC.Name = "oneTimeOccuranceUC"
        Me.oneTimeOccuranceUC.OccuranceDateTime = New Date(2009, 1, 25, 18, 20, 48, 0)
        Me.oneTimeOccuranceUC.Size = New System.Drawing.Size(610, 57)
        Me.oneTimeOccuranceUC.TabIndex = 4
        '
        'btnTasksinSchedule
        '
        Me.btnTasksinSchedule.Image = Global.ServerAdminCommon.My.Resources.Resources.ClockSchedule16
        Me.btnTasksinSchedule.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnTasksinSchedule.Location = New System.Drawing.Point(458, 4)
        Me.btnTasksinSchedule.Name = "btnTasksinSchedule"
        Me.btnTasksinSchedule.Size = New System.Drawing.Size(124, 28)
        Me.btnTasksinSchedule.TabIndex = 5
        Me.btnTasksinSchedule.Text = "     &Tasks in Schedule"
        Me.btnTasksinSchedule.UseVisualStyleBackColor = True
        '
        'DefineScheduleForm
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(633, 679)
        Me.Controls.Add(Me.flowLayoutPanelMain)
        Me.Controls.Add(Me.cbScheduleType)
        Me.Controls.Add(Me.lblScheduleType)
        Me.Controls.Add(Me.txtScheduleName)
        Me.Controls.Add(Me.btnTasksinSchedule)
        Me.Controls.Add(Me.lblScheduleName)
        Me.Controls.Add(Me.oneTimeOccuranceUC)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "DefineScheduleForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Add/Edit Schedule"
        Me.flowLayoutPanelMain.ResumeLayout(False)
        Me.flowLayoutPanelMain.PerformLayout()
        Me.panelButtons.ResumeLayout(False)
        Me.panelButtons.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblScheduleName As System.Windows.Forms.Label
    Friend WithEvents lblScheduleType As System.Windows.Forms.Label
    Friend WithEvents cbScheduleType As System.Windows.Forms.ComboBox
    Friend WithEvents oneTimeOccuranceUC As ServerAdminCommon.OneTimeOccuranceUC
    Friend WithEvents flowLayoutPanelMain As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents dailyFrequencyUC As ServerAdminCommon.DailyFrequencyUC
    Friend WithEvents durationUC As ServerAdminCommon.DurationUC
    Friend WithEvents frequencyUC As ServerAdminCommon.FrequencyUC
    Friend WithEvents panelButtons As System.Windows.Forms.Panel
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents separatorOneTime As System.Windows.Forms.Label
    Friend WithEvents lblHeader As System.Windows.Forms.Label
    Friend WithEvents tbSummary As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnTasksinSchedule As System.Windows.Forms.Button
    Private WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents txtScheduleName As System.Windows.Forms.TextBox
End Class
