<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OneTimeOccuranceUC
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
        Me.dtpTime = New System.Windows.Forms.DateTimePicker
        Me.lblTime = New System.Windows.Forms.Label
        Me.dtpDate = New System.Windows.Forms.DateTimePicker
        Me.lblData = New System.Windows.Forms.Label
        Me.lblHeader = New System.Windows.Forms.Label
        Me.separatorOneTime = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'dtpTime
        '
        Me.dtpTime.Format = System.Windows.Forms.DateTimePickerFormat.Time
        Me.dtpTime.Location = New System.Drawing.Point(397, 22)
        Me.dtpTime.Name = "dtpTime"
        Me.dtpTime.ShowUpDown = True
        Me.dtpTime.Size = New System.Drawing.Size(92, 20)
        Me.dtpTime.TabIndex = 7
        '
        'lblTime
        '
        Me.lblTime.AutoSize = True
        Me.lblTime.Location = New System.Drawing.Point(314, 26)
        Me.lblTime.Name = "lblTime"
        Me.lblTime.Size = New System.Drawing.Size(33, 13)
        Me.lblTime.TabIndex = 6
        Me.lblTime.Text = "Time:"
        '
        'dtpDate
        '
        Me.dtpDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpDate.Location = New System.Drawing.Point(124, 22)
        Me.dtpDate.Name = "dtpDate"
        Me.dtpDate.Size = New System.Drawing.Size(104, 20)
        Me.dtpDate.TabIndex = 5
        '
        'lblData
        '
        Me.lblData.AutoSize = True
        Me.lblData.Location = New System.Drawing.Point(5, 26)
        Me.lblData.Name = "lblData"
        Me.lblData.Size = New System.Drawing.Size(34, 13)
        Me.lblData.TabIndex = 4
        Me.lblData.Text = "Date:"
        '
        'lblHeader
        '
        Me.lblHeader.AutoSize = True
        Me.lblHeader.Location = New System.Drawing.Point(5, 2)
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.Size = New System.Drawing.Size(107, 13)
        Me.lblHeader.TabIndex = 8
        Me.lblHeader.Text = "One-time occurrence"
        '
        'separatorOneTime
        '
        Me.separatorOneTime.AutoSize = True
        Me.separatorOneTime.Enabled = False
        Me.separatorOneTime.ForeColor = System.Drawing.SystemColors.ButtonShadow
        Me.separatorOneTime.Location = New System.Drawing.Point(109, -2)
        Me.separatorOneTime.Name = "separatorOneTime"
        Me.separatorOneTime.Size = New System.Drawing.Size(487, 13)
        Me.separatorOneTime.TabIndex = 9
        Me.separatorOneTime.Text = "________________________________________________________________________________"
        '
        'OneTimeOccuranceUC
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.separatorOneTime)
        Me.Controls.Add(Me.lblHeader)
        Me.Controls.Add(Me.dtpTime)
        Me.Controls.Add(Me.lblTime)
        Me.Controls.Add(Me.dtpDate)
        Me.Controls.Add(Me.lblData)
        Me.Name = "OneTimeOccuranceUC"
        Me.Size = New System.Drawing.Size(606, 57)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dtpTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblTime As System.Windows.Forms.Label
    Friend WithEvents dtpDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblData As System.Windows.Forms.Label
    Friend WithEvents lblHeader As System.Windows.Forms.Label
    Friend WithEvents separatorOneTime As System.Windows.Forms.Label

End Class
