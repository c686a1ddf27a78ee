Imports HelperLibrary

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class StatusStripServerUC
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
        Me.components = New System.ComponentModel.Container()
        Me.StatusStripServer = New System.Windows.Forms.StatusStrip()
        Me.tsslMessage = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsslServiceLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsslService = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsslStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsslStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsProgress = New System.Windows.Forms.ToolStripProgressBar()
        Me.tsslPercentage = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tmrClearMessage = New HelperLibrary.TimerEx(Me.components)
        Me.StatusStripServer.SuspendLayout()
        Me.SuspendLayout()
        '
        'StatusStripServer
        '
        Me.StatusStripServer.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StatusStripServer.AutoSize = False
        Me.StatusStripServer.Dock = System.Windows.Forms.DockStyle.None
        Me.StatusStripServer.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsslMessage, Me.tsProgress, Me.tsslPercentage, Me.tsslStatusLabel, Me.tsslStatus, Me.tsslServiceLabel, Me.tsslService})
        Me.StatusStripServer.Location = New System.Drawing.Point(0, 0)
        Me.StatusStripServer.Name = "StatusStripServer"
        Me.StatusStripServer.Size = New System.Drawing.Size(642, 24)
        Me.StatusStripServer.SizingGrip = False
        Me.StatusStripServer.TabIndex = 1
        Me.StatusStripServer.Text = "StatusStrip1"
        '
        'tsslMessage
        '
        Me.tsslMessage.Name = "tsslMessage"
        Me.tsslMessage.Size = New System.Drawing.Size(334, 19)
        Me.tsslMessage.Spring = True
        Me.tsslMessage.Text = "..."
        Me.tsslMessage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tsslServiceLabel
        '
        Me.tsslServiceLabel.Image = My.Resources.Resources.ServiceAlt16
        Me.tsslServiceLabel.Name = "tsslServiceLabel"
        Me.tsslServiceLabel.Size = New System.Drawing.Size(62, 19)
        Me.tsslServiceLabel.Text = "Service:"
        '
        'tsslService
        '
        Me.tsslService.Name = "tsslService"
        Me.tsslService.Size = New System.Drawing.Size(19, 19)
        Me.tsslService.Text = "..."
        '
        'tsslStatusLabel
        '
        Me.tsslStatusLabel.Name = "tsslStatusLabel"
        Me.tsslStatusLabel.Size = New System.Drawing.Size(42, 19)
        Me.tsslStatusLabel.Text = "Status:"
        '
        'tsslStatus
        '
        Me.tsslStatus.Name = "tsslStatus"
        Me.tsslStatus.Size = New System.Drawing.Size(19, 19)
        Me.tsslStatus.Text = "..."
        '
        'tsProgress
        '
        Me.tsProgress.Name = "tsProgress"
        Me.tsProgress.Size = New System.Drawing.Size(100, 18)
        '
        'tsslPercentage
        '
        Me.tsslPercentage.Name = "tsslPercentage"
        Me.tsslPercentage.Size = New System.Drawing.Size(18, 19)
        Me.tsslPercentage.Text = "%"
        '
        'tmrClearMessage
        '
        Me.tmrClearMessage.Enabled = True
        Me.tmrClearMessage.Interval = 5000
        Me.tmrClearMessage.Remaining = 1000
        Me.tmrClearMessage.RemainingInterval = 1000
        '
        'StatusStripServerUC
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.StatusStripServer)
        Me.Name = "StatusStipServerUC"
        Me.Size = New System.Drawing.Size(642, 24)
        Me.StatusStripServer.ResumeLayout(False)
        Me.StatusStripServer.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents StatusStripServer As System.Windows.Forms.StatusStrip
    Public WithEvents tsslMessage As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents tsslServiceLabel As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents tsslService As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents tsslStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents tsslStatus As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents tsslPercentage As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents tsProgress As System.Windows.Forms.ToolStripProgressBar
    Public WithEvents tmrClearMessage As HelperLibrary.TimerEx

End Class
