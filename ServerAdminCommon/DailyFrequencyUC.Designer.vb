<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DailyFrequencyUC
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
        Me.lblEndingAt = New System.Windows.Forms.Label
        Me.dtpStartAt = New System.Windows.Forms.DateTimePicker
        Me.lblStartAt = New System.Windows.Forms.Label
        Me.dtpOnce = New System.Windows.Forms.DateTimePicker
        Me.cbMH = New System.Windows.Forms.ComboBox
        Me.rbEvery = New System.Windows.Forms.RadioButton
        Me.rbOnce = New System.Windows.Forms.RadioButton
        Me.lblHeader = New System.Windows.Forms.Label
        Me.separatorOneTime = New System.Windows.Forms.Label
        Me.numericUpDownMinuteOrHour = New HelperLibrary.ImmediateNumericUpDown
        Me.dtpEndAt = New System.Windows.Forms.DateTimePicker
        CType(Me.numericUpDownMinuteOrHour, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblEndingAt
        '
        Me.lblEndingAt.AutoSize = True
        Me.lblEndingAt.Location = New System.Drawing.Point(320, 84)
        Me.lblEndingAt.Name = "lblEndingAt"
        Me.lblEndingAt.Size = New System.Drawing.Size(56, 13)
        Me.lblEndingAt.TabIndex = 9
        Me.lblEndingAt.Text = "Ending at:"
        '
        'dtpStartAt
        '
        Me.dtpStartAt.Format = System.Windows.Forms.DateTimePickerFormat.Time
        Me.dtpStartAt.Location = New System.Drawing.Point(403, 54)
        Me.dtpStartAt.Name = "dtpStartAt"
        Me.dtpStartAt.ShowUpDown = True
        Me.dtpStartAt.Size = New System.Drawing.Size(104, 20)
        Me.dtpStartAt.TabIndex = 8
        '
        'lblStartAt
        '
        Me.lblStartAt.AutoSize = True
        Me.lblStartAt.Location = New System.Drawing.Point(320, 58)
        Me.lblStartAt.Name = "lblStartAt"
        Me.lblStartAt.Size = New System.Drawing.Size(62, 13)
        Me.lblStartAt.TabIndex = 7
        Me.lblStartAt.Text = "Starting at:"
        '
        'dtpOnce
        '
        Me.dtpOnce.Format = System.Windows.Forms.DateTimePickerFormat.Time
        Me.dtpOnce.Location = New System.Drawing.Point(117, 22)
        Me.dtpOnce.Name = "dtpOnce"
        Me.dtpOnce.ShowUpDown = True
        Me.dtpOnce.Size = New System.Drawing.Size(104, 20)
        Me.dtpOnce.TabIndex = 3
        '
        'cbMH
        '
        Me.cbMH.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbMH.FormattingEnabled = True
        Me.cbMH.Items.AddRange(New Object() {"hour(s)", "minute(s)"})
        Me.cbMH.Location = New System.Drawing.Point(189, 54)
        Me.cbMH.Name = "cbMH"
        Me.cbMH.Size = New System.Drawing.Size(93, 21)
        Me.cbMH.TabIndex = 6
        '
        'rbEvery
        '
        Me.rbEvery.AutoSize = True
        Me.rbEvery.Location = New System.Drawing.Point(4, 56)
        Me.rbEvery.Name = "rbEvery"
        Me.rbEvery.Size = New System.Drawing.Size(93, 17)
        Me.rbEvery.TabIndex = 4
        Me.rbEvery.Text = "Occurs every:"
        Me.rbEvery.UseVisualStyleBackColor = True
        '
        'rbOnce
        '
        Me.rbOnce.AutoSize = True
        Me.rbOnce.Location = New System.Drawing.Point(4, 24)
        Me.rbOnce.Name = "rbOnce"
        Me.rbOnce.Size = New System.Drawing.Size(101, 17)
        Me.rbOnce.TabIndex = 2
        Me.rbOnce.Text = "Occurs once at:"
        Me.rbOnce.UseVisualStyleBackColor = True
        '
        'lblHeader
        '
        Me.lblHeader.AutoSize = True
        Me.lblHeader.Location = New System.Drawing.Point(3, 3)
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.Size = New System.Drawing.Size(84, 13)
        Me.lblHeader.TabIndex = 0
        Me.lblHeader.Text = "Daily Frequency"
        '
        'separatorOneTime
        '
        Me.separatorOneTime.AutoSize = True
        Me.separatorOneTime.Enabled = False
        Me.separatorOneTime.ForeColor = System.Drawing.SystemColors.ButtonShadow
        Me.separatorOneTime.Location = New System.Drawing.Point(86, -1)
        Me.separatorOneTime.Name = "separatorOneTime"
        Me.separatorOneTime.Size = New System.Drawing.Size(505, 13)
        Me.separatorOneTime.TabIndex = 1
        Me.separatorOneTime.Text = "___________________________________________________________________________________"
        '
        'numericUpDownMinuteOrHour
        '
        Me.numericUpDownMinuteOrHour.Location = New System.Drawing.Point(117, 54)
        Me.numericUpDownMinuteOrHour.Name = "numericUpDownMinuteOrHour"
        Me.numericUpDownMinuteOrHour.Size = New System.Drawing.Size(55, 20)
        Me.numericUpDownMinuteOrHour.TabIndex = 5
        '
        'dtpEndAt
        '
        Me.dtpEndAt.Format = System.Windows.Forms.DateTimePickerFormat.Time
        Me.dtpEndAt.Location = New System.Drawing.Point(403, 80)
        Me.dtpEndAt.Name = "dtpEndAt"
        Me.dtpEndAt.ShowUpDown = True
        Me.dtpEndAt.Size = New System.Drawing.Size(104, 20)
        Me.dtpEndAt.TabIndex = 10
        '
        'DailyFrequencyUC
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.dtpEndAt)
        Me.Controls.Add(Me.numericUpDownMinuteOrHour)
        Me.Controls.Add(Me.separatorOneTime)
        Me.Controls.Add(Me.lblHeader)
        Me.Controls.Add(Me.lblEndingAt)
        Me.Controls.Add(Me.dtpStartAt)
        Me.Controls.Add(Me.lblStartAt)
        Me.Controls.Add(Me.dtpOnce)
        Me.Controls.Add(Me.cbMH)
        Me.Controls.Add(Me.rbEvery)
        Me.Controls.Add(Me.rbOnce)
        Me.Name = "DailyFrequencyUC"
        Me.Size = New System.Drawing.Size(615, 109)
        CType(Me.numericUpDownMinuteOrHour, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblEndingAt As System.Windows.Forms.Label
    Friend WithEvents dtpStartAt As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblStartAt As System.Windows.Forms.Label
    Friend WithEvents dtpOnce As System.Windows.Forms.DateTimePicker
    Friend WithEvents cbMH As System.Windows.Forms.ComboBox
    Friend WithEvents rbEvery As System.Windows.Forms.RadioButton
    Friend WithEvents rbOnce As System.Windows.Forms.RadioButton
    Friend WithEvents lblHeader As System.Windows.Forms.Label
    Friend WithEvents separatorOneTime As System.Windows.Forms.Label
    Friend WithEvents numericUpDownMinuteOrHour As HelperLibrary.ImmediateNumericUpDown
    Friend WithEvents dtpEndAt As System.Windows.Forms.DateTimePicker

End Class
