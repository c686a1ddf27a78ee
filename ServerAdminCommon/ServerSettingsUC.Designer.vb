<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ServerSettingsUC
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
        Me.btnEBTestConnection = New System.Windows.Forms.Button
        Me.tbEBPassword = New System.Windows.Forms.TextBox
        Me.tbEBUsername = New System.Windows.Forms.TextBox
        Me.tbEBServer = New System.Windows.Forms.TextBox
        Me.lblEBPassword = New System.Windows.Forms.Label
        Me.lblEBUsername = New System.Windows.Forms.Label
        Me.lblEBServer = New System.Windows.Forms.Label
        Me.tbEBDatabase = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.LabelRequireRestart = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'btnEBTestConnection
        '
        Me.btnEBTestConnection.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btnEBTestConnection.Image = My.Resources.Resources.CorrectAlt16
        Me.btnEBTestConnection.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEBTestConnection.Location = New System.Drawing.Point(142, 125)
        Me.btnEBTestConnection.Name = "btnEBTestConnection"
        Me.btnEBTestConnection.Size = New System.Drawing.Size(108, 28)
        Me.btnEBTestConnection.TabIndex = 8
        Me.btnEBTestConnection.Text = "    &Test Connection"
        Me.btnEBTestConnection.UseVisualStyleBackColor = True
        '
        'tbEBPassword
        '
        Me.tbEBPassword.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbEBPassword.Location = New System.Drawing.Point(100, 93)
        Me.tbEBPassword.Name = "tbEBPassword"
        Me.tbEBPassword.Size = New System.Drawing.Size(285, 20)
        Me.tbEBPassword.TabIndex = 7
        Me.tbEBPassword.UseSystemPasswordChar = True
        '
        'tbEBUsername
        '
        Me.tbEBUsername.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbEBUsername.Location = New System.Drawing.Point(100, 65)
        Me.tbEBUsername.Name = "tbEBUsername"
        Me.tbEBUsername.Size = New System.Drawing.Size(285, 20)
        Me.tbEBUsername.TabIndex = 5
        '
        'tbEBServer
        '
        Me.tbEBServer.AccessibleDescription = ""
        Me.tbEBServer.AccessibleName = ""
        Me.tbEBServer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbEBServer.Location = New System.Drawing.Point(100, 9)
        Me.tbEBServer.Name = "tbEBServer"
        Me.tbEBServer.Size = New System.Drawing.Size(285, 20)
        Me.tbEBServer.TabIndex = 1
        '
        'lblEBPassword
        '
        Me.lblEBPassword.AutoSize = True
        Me.lblEBPassword.Location = New System.Drawing.Point(11, 97)
        Me.lblEBPassword.Name = "lblEBPassword"
        Me.lblEBPassword.Size = New System.Drawing.Size(53, 13)
        Me.lblEBPassword.TabIndex = 6
        Me.lblEBPassword.Text = "Password"
        Me.lblEBPassword.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblEBUsername
        '
        Me.lblEBUsername.AutoSize = True
        Me.lblEBUsername.Location = New System.Drawing.Point(11, 69)
        Me.lblEBUsername.Name = "lblEBUsername"
        Me.lblEBUsername.Size = New System.Drawing.Size(55, 13)
        Me.lblEBUsername.TabIndex = 4
        Me.lblEBUsername.Text = "Username"
        Me.lblEBUsername.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblEBServer
        '
        Me.lblEBServer.AutoSize = True
        Me.lblEBServer.Location = New System.Drawing.Point(11, 13)
        Me.lblEBServer.Name = "lblEBServer"
        Me.lblEBServer.Size = New System.Drawing.Size(88, 13)
        Me.lblEBServer.TabIndex = 0
        Me.lblEBServer.Text = "Database Server"
        Me.lblEBServer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbEBDatabase
        '
        Me.tbEBDatabase.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbEBDatabase.Location = New System.Drawing.Point(100, 37)
        Me.tbEBDatabase.Name = "tbEBDatabase"
        Me.tbEBDatabase.Size = New System.Drawing.Size(285, 20)
        Me.tbEBDatabase.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(11, 41)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(83, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Database Name"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelRequireRestart
        '
        Me.LabelRequireRestart.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.LabelRequireRestart.AutoSize = True
        Me.LabelRequireRestart.Location = New System.Drawing.Point(152, 159)
        Me.LabelRequireRestart.Name = "LabelRequireRestart"
        Me.LabelRequireRestart.Size = New System.Drawing.Size(88, 13)
        Me.LabelRequireRestart.TabIndex = 9
        Me.LabelRequireRestart.Text = "Requires Restart"
        '
        'ServerSettingsUC
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.LabelRequireRestart)
        Me.Controls.Add(Me.tbEBDatabase)
        Me.Controls.Add(Me.btnEBTestConnection)
        Me.Controls.Add(Me.tbEBPassword)
        Me.Controls.Add(Me.tbEBUsername)
        Me.Controls.Add(Me.tbEBServer)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblEBPassword)
        Me.Controls.Add(Me.lblEBUsername)
        Me.Controls.Add(Me.lblEBServer)
        Me.Name = "ServerSettingsUC"
        Me.Size = New System.Drawing.Size(392, 181)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblEBPassword As System.Windows.Forms.Label
    Friend WithEvents lblEBUsername As System.Windows.Forms.Label
    Friend WithEvents lblEBServer As System.Windows.Forms.Label
    Private WithEvents tbEBPassword As System.Windows.Forms.TextBox
    Private WithEvents tbEBUsername As System.Windows.Forms.TextBox
    Private WithEvents tbEBServer As System.Windows.Forms.TextBox
    Private WithEvents tbEBDatabase As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents LabelRequireRestart As System.Windows.Forms.Label
    Private WithEvents btnEBTestConnection As System.Windows.Forms.Button

End Class
