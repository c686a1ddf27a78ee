<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrequencyUC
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
        Me.cbOccurance = New System.Windows.Forms.ComboBox()
        Me.lblOccurs = New System.Windows.Forms.Label()
        Me.lblHeader = New System.Windows.Forms.Label()
        Me.separatorOneTime = New System.Windows.Forms.Label()
        Me.flowLayoutPanelOccuranceControls = New System.Windows.Forms.FlowLayoutPanel()
        Me.dailyOccuranceUC = New ServerAdminCommon.DailyOccuranceUC()
        Me.weeklyOccuranceUC = New ServerAdminCommon.WeeklyOccuranceUC()
        Me.monthlyOccuranceUC = New ServerAdminCommon.MonthlyOccuranceUC()
        Me.flowLayoutPanelOccuranceControls.SuspendLayout()
        Me.SuspendLayout()
        '
        'cbOccurance
        '
        Me.cbOccurance.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbOccurance.FormattingEnabled = True
        Me.cbOccurance.Location = New System.Drawing.Point(118, 24)
        Me.cbOccurance.Name = "cbOccurance"
        Me.cbOccurance.Size = New System.Drawing.Size(121, 21)
        Me.cbOccurance.TabIndex = 6
        '
        'lblOccurs
        '
        Me.lblOccurs.AutoSize = True
        Me.lblOccurs.Location = New System.Drawing.Point(2, 28)
        Me.lblOccurs.Name = "lblOccurs"
        Me.lblOccurs.Size = New System.Drawing.Size(44, 13)
        Me.lblOccurs.TabIndex = 5
        Me.lblOccurs.Text = "Occurs:"
        '
        'lblHeader
        '
        Me.lblHeader.AutoSize = True
        Me.lblHeader.Location = New System.Drawing.Point(1, 3)
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.Size = New System.Drawing.Size(58, 13)
        Me.lblHeader.TabIndex = 8
        Me.lblHeader.Text = "Frequency"
        '
        'separatorOneTime
        '
        Me.separatorOneTime.AutoSize = True
        Me.separatorOneTime.Enabled = False
        Me.separatorOneTime.ForeColor = System.Drawing.SystemColors.ButtonShadow
        Me.separatorOneTime.Location = New System.Drawing.Point(59, -1)
        Me.separatorOneTime.Name = "separatorOneTime"
        Me.separatorOneTime.Size = New System.Drawing.Size(529, 13)
        Me.separatorOneTime.TabIndex = 9
        Me.separatorOneTime.Text = "_______________________________________________________________________________________"
        '
        'flowLayoutPanelOccuranceControls
        '
        Me.flowLayoutPanelOccuranceControls.AutoSize = True
        Me.flowLayoutPanelOccuranceControls.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.flowLayoutPanelOccuranceControls.Controls.Add(Me.dailyOccuranceUC)
        Me.flowLayoutPanelOccuranceControls.Controls.Add(Me.weeklyOccuranceUC)
        Me.flowLayoutPanelOccuranceControls.Controls.Add(Me.monthlyOccuranceUC)
        Me.flowLayoutPanelOccuranceControls.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.flowLayoutPanelOccuranceControls.Location = New System.Drawing.Point(0, 51)
        Me.flowLayoutPanelOccuranceControls.Name = "flowLayoutPanelOccuranceControls"
        Me.flowLayoutPanelOccuranceControls.Size = New System.Drawing.Size(603, 188)
        Me.flowLayoutPanelOccuranceControls.TabIndex = 13
        '
        'dailyOccuranceUC
        '
        Me.dailyOccuranceUC.DailyOccurance = 1
        Me.dailyOccuranceUC.Location = New System.Drawing.Point(3, 3)
        Me.dailyOccuranceUC.Name = "dailyOccuranceUC"
        Me.dailyOccuranceUC.Size = New System.Drawing.Size(329, 27)
        Me.dailyOccuranceUC.TabIndex = 10
        '
        'weeklyOccuranceUC
        '
        Me.weeklyOccuranceUC.DaysOfWeek = CType(16, HelperLibrary.ScheduleEngine.ScheduleDayOfWeek)
        Me.weeklyOccuranceUC.Location = New System.Drawing.Point(3, 36)
        Me.weeklyOccuranceUC.Name = "weeklyOccuranceUC"
        Me.weeklyOccuranceUC.Size = New System.Drawing.Size(514, 78)
        Me.weeklyOccuranceUC.TabIndex = 13
        Me.weeklyOccuranceUC.WeeklyOccurance = 1
        '
        'monthlyOccuranceUC
        '
        Me.monthlyOccuranceUC.Location = New System.Drawing.Point(3, 120)
        Me.monthlyOccuranceUC.Name = "monthlyOccuranceUC"
        Me.monthlyOccuranceUC.Size = New System.Drawing.Size(597, 65)
        Me.monthlyOccuranceUC.TabIndex = 12
        '
        'FrequencyUC
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.flowLayoutPanelOccuranceControls)
        Me.Controls.Add(Me.separatorOneTime)
        Me.Controls.Add(Me.lblHeader)
        Me.Controls.Add(Me.cbOccurance)
        Me.Controls.Add(Me.lblOccurs)
        Me.Name = "FrequencyUC"
        Me.Size = New System.Drawing.Size(606, 242)
        Me.flowLayoutPanelOccuranceControls.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cbOccurance As System.Windows.Forms.ComboBox
    Friend WithEvents lblOccurs As System.Windows.Forms.Label
    Friend WithEvents lblHeader As System.Windows.Forms.Label
    Friend WithEvents separatorOneTime As System.Windows.Forms.Label
    Public WithEvents dailyOccuranceUC As DailyOccuranceUC
    Public WithEvents monthlyOccuranceUC As MonthlyOccuranceUC
    Friend WithEvents flowLayoutPanelOccuranceControls As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents weeklyOccuranceUC As WeeklyOccuranceUC
End Class
