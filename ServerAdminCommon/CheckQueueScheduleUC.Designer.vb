<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CheckQueueScheduleUC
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
        Me.btnSchedules = New System.Windows.Forms.Button
        Me.lblCheckQueueSchedule = New System.Windows.Forms.Label
        Me.tbSchedule = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'btnSchedules
        '
        Me.btnSchedules.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSchedules.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSchedules.ImageIndex = 8
        Me.btnSchedules.Location = New System.Drawing.Point(284, 6)
        Me.btnSchedules.Name = "btnSchedules"
        Me.btnSchedules.Size = New System.Drawing.Size(78, 28)
        Me.btnSchedules.TabIndex = 1
        Me.btnSchedules.Text = "S&chedule"
        Me.btnSchedules.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnSchedules.UseVisualStyleBackColor = True
        '
        'lblCheckQueueSchedule
        '
        Me.lblCheckQueueSchedule.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCheckQueueSchedule.Location = New System.Drawing.Point(7, 7)
        Me.lblCheckQueueSchedule.Name = "lblCheckQueueSchedule"
        Me.lblCheckQueueSchedule.Size = New System.Drawing.Size(271, 38)
        Me.lblCheckQueueSchedule.TabIndex = 0
        Me.lblCheckQueueSchedule.Text = "Specify how frequently the queue is serviced"
        '
        'tbSchedule
        '
        Me.tbSchedule.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbSchedule.Location = New System.Drawing.Point(3, 48)
        Me.tbSchedule.Multiline = True
        Me.tbSchedule.Name = "tbSchedule"
        Me.tbSchedule.ReadOnly = True
        Me.tbSchedule.Size = New System.Drawing.Size(360, 98)
        Me.tbSchedule.TabIndex = 2
        '
        'CheckQueueScheduleUC
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tbSchedule)
        Me.Controls.Add(Me.btnSchedules)
        Me.Controls.Add(Me.lblCheckQueueSchedule)
        Me.Name = "CheckQueueScheduleUC"
        Me.Size = New System.Drawing.Size(366, 149)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents btnSchedules As System.Windows.Forms.Button
    Friend WithEvents tbSchedule As System.Windows.Forms.TextBox
    Public WithEvents lblCheckQueueSchedule As System.Windows.Forms.Label


End Class
