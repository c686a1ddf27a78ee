<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DurationUC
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
        Me.lblStartAt = New System.Windows.Forms.Label()
        Me.rbNoEndDate = New System.Windows.Forms.RadioButton()
        Me.rbEndDate = New System.Windows.Forms.RadioButton()
        Me.lblHeader = New System.Windows.Forms.Label()
        Me.separatorOneTime = New System.Windows.Forms.Label()
        Me.dtpStart = New System.Windows.Forms.DateTimePicker()
        Me.dtpEnd = New System.Windows.Forms.DateTimePicker()
        Me.SuspendLayout()
        '
        'lblStartAt
        '
        Me.lblStartAt.AutoSize = True
        Me.lblStartAt.Location = New System.Drawing.Point(3, 28)
        Me.lblStartAt.Name = "lblStartAt"
        Me.lblStartAt.Size = New System.Drawing.Size(60, 13)
        Me.lblStartAt.TabIndex = 2
        Me.lblStartAt.Text = "Start date:"
        '
        'rbNoEndDate
        '
        Me.rbNoEndDate.AutoSize = True
        Me.rbNoEndDate.Location = New System.Drawing.Point(279, 51)
        Me.rbNoEndDate.Name = "rbNoEndDate"
        Me.rbNoEndDate.Size = New System.Drawing.Size(84, 17)
        Me.rbNoEndDate.TabIndex = 6
        Me.rbNoEndDate.Text = "No end date"
        Me.rbNoEndDate.UseVisualStyleBackColor = True
        '
        'rbEndDate
        '
        Me.rbEndDate.AutoSize = True
        Me.rbEndDate.Location = New System.Drawing.Point(279, 26)
        Me.rbEndDate.Name = "rbEndDate"
        Me.rbEndDate.Size = New System.Drawing.Size(72, 17)
        Me.rbEndDate.TabIndex = 4
        Me.rbEndDate.Text = "End date:"
        Me.rbEndDate.UseVisualStyleBackColor = True
        '
        'lblHeader
        '
        Me.lblHeader.AutoSize = True
        Me.lblHeader.Location = New System.Drawing.Point(3, 3)
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.Size = New System.Drawing.Size(48, 13)
        Me.lblHeader.TabIndex = 0
        Me.lblHeader.Text = "Duration"
        '
        'separatorOneTime
        '
        Me.separatorOneTime.AutoSize = True
        Me.separatorOneTime.Enabled = False
        Me.separatorOneTime.ForeColor = System.Drawing.SystemColors.ButtonShadow
        Me.separatorOneTime.Location = New System.Drawing.Point(50, -2)
        Me.separatorOneTime.Name = "separatorOneTime"
        Me.separatorOneTime.Size = New System.Drawing.Size(541, 13)
        Me.separatorOneTime.TabIndex = 1
        Me.separatorOneTime.Text = "_________________________________________________________________________________________"
        '
        'dtpStart
        '
        Me.dtpStart.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpStart.Location = New System.Drawing.Point(114, 24)
        Me.dtpStart.Name = "dtpStart"
        Me.dtpStart.Size = New System.Drawing.Size(104, 20)
        Me.dtpStart.TabIndex = 3
        '
        'dtpEnd
        '
        Me.dtpEnd.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpEnd.Location = New System.Drawing.Point(386, 24)
        Me.dtpEnd.Name = "dtpEnd"
        Me.dtpEnd.Size = New System.Drawing.Size(104, 20)
        Me.dtpEnd.TabIndex = 5
        '
        'DurationUC
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.dtpEnd)
        Me.Controls.Add(Me.dtpStart)
        Me.Controls.Add(Me.separatorOneTime)
        Me.Controls.Add(Me.lblHeader)
        Me.Controls.Add(Me.lblStartAt)
        Me.Controls.Add(Me.rbNoEndDate)
        Me.Controls.Add(Me.rbEndDate)
        Me.Name = "DurationUC"
        Me.Size = New System.Drawing.Size(615, 74)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblStartAt As System.Windows.Forms.Label
    Friend WithEvents rbNoEndDate As System.Windows.Forms.RadioButton
    Friend WithEvents rbEndDate As System.Windows.Forms.RadioButton
    Friend WithEvents lblHeader As System.Windows.Forms.Label
    Friend WithEvents separatorOneTime As System.Windows.Forms.Label
    Friend WithEvents dtpStart As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpEnd As System.Windows.Forms.DateTimePicker

End Class
