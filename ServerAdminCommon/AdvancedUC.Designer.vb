<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AdvancedUC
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
        Me.chkSuppressMessages = New System.Windows.Forms.CheckBox
        Me.chkStartinTray = New System.Windows.Forms.CheckBox
        Me.chkLogSchedule = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'chkSuppressMessages
        '
        Me.chkSuppressMessages.AutoSize = True
        Me.chkSuppressMessages.Location = New System.Drawing.Point(15, 12)
        Me.chkSuppressMessages.Name = "chkSuppressMessages"
        Me.chkSuppressMessages.Size = New System.Drawing.Size(120, 17)
        Me.chkSuppressMessages.TabIndex = 0
        Me.chkSuppressMessages.Text = "Suppress messages"
        Me.chkSuppressMessages.UseVisualStyleBackColor = True
        '
        'chkStartinTray
        '
        Me.chkStartinTray.AutoSize = True
        Me.chkStartinTray.Location = New System.Drawing.Point(15, 35)
        Me.chkStartinTray.Name = "chkStartinTray"
        Me.chkStartinTray.Size = New System.Drawing.Size(145, 17)
        Me.chkStartinTray.TabIndex = 1
        Me.chkStartinTray.Text = "Show icon in system tray"
        Me.chkStartinTray.UseVisualStyleBackColor = True
        '
        'chkLogSchedule
        '
        Me.chkLogSchedule.AutoSize = True
        Me.chkLogSchedule.Location = New System.Drawing.Point(15, 58)
        Me.chkLogSchedule.Name = "chkLogSchedule"
        Me.chkLogSchedule.Size = New System.Drawing.Size(121, 17)
        Me.chkLogSchedule.TabIndex = 2
        Me.chkLogSchedule.Text = "Enable Schedule log"
        Me.chkLogSchedule.UseVisualStyleBackColor = True
        '
        'AdvancedUC
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.chkLogSchedule)
        Me.Controls.Add(Me.chkStartinTray)
        Me.Controls.Add(Me.chkSuppressMessages)
        Me.Name = "AdvancedUC"
        Me.Size = New System.Drawing.Size(366, 108)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected WithEvents chkSuppressMessages As System.Windows.Forms.CheckBox
    Protected WithEvents chkStartinTray As System.Windows.Forms.CheckBox
    Protected WithEvents chkLogSchedule As System.Windows.Forms.CheckBox

End Class
