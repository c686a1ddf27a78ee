<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EmailSettingsUC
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
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.lblPassword = New System.Windows.Forms.Label
        Me.txtUsername = New System.Windows.Forms.TextBox
        Me.lblSMTPUsername = New System.Windows.Forms.Label
        Me.txtSMTPServer = New System.Windows.Forms.TextBox
        Me.lblSMTPServer = New System.Windows.Forms.Label
        Me.chkEnableEmailing = New System.Windows.Forms.CheckBox
        Me.chkLogEmail = New System.Windows.Forms.CheckBox
        Me.tbEmail = New System.Windows.Forms.TextBox
        Me.lblServiceNotificationsEmail = New System.Windows.Forms.Label
        Me.ButtonSendTestEmail = New System.Windows.Forms.Button
        Me.LblTimes = New System.Windows.Forms.Label
        Me.txtTimes = New HelperLibrary.NumbersOnlyTextBox
        Me.LblRetry = New System.Windows.Forms.Label
        Me.CheckBoxForceEmails = New System.Windows.Forms.CheckBox
        Me.TextBoxForceEmails = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'txtPassword
        '
        Me.txtPassword.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPassword.Location = New System.Drawing.Point(131, 74)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.Size = New System.Drawing.Size(244, 20)
        Me.txtPassword.TabIndex = 7
        Me.txtPassword.UseSystemPasswordChar = True
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.Location = New System.Drawing.Point(23, 79)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(82, 13)
        Me.lblPassword.TabIndex = 6
        Me.lblPassword.Text = "SMTP Password"
        '
        'txtUsername
        '
        Me.txtUsername.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtUsername.Location = New System.Drawing.Point(131, 48)
        Me.txtUsername.Name = "txtUsername"
        Me.txtUsername.Size = New System.Drawing.Size(244, 20)
        Me.txtUsername.TabIndex = 5
        '
        'lblSMTPUsername
        '
        Me.lblSMTPUsername.AutoSize = True
        Me.lblSMTPUsername.Location = New System.Drawing.Point(23, 54)
        Me.lblSMTPUsername.Name = "lblSMTPUsername"
        Me.lblSMTPUsername.Size = New System.Drawing.Size(84, 13)
        Me.lblSMTPUsername.TabIndex = 4
        Me.lblSMTPUsername.Text = "SMTP Username"
        '
        'txtSMTPServer
        '
        Me.txtSMTPServer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSMTPServer.Location = New System.Drawing.Point(131, 22)
        Me.txtSMTPServer.Name = "txtSMTPServer"
        Me.txtSMTPServer.Size = New System.Drawing.Size(244, 20)
        Me.txtSMTPServer.TabIndex = 3
        '
        'lblSMTPServer
        '
        Me.lblSMTPServer.AutoSize = True
        Me.lblSMTPServer.Location = New System.Drawing.Point(23, 29)
        Me.lblSMTPServer.Name = "lblSMTPServer"
        Me.lblSMTPServer.Size = New System.Drawing.Size(68, 13)
        Me.lblSMTPServer.TabIndex = 2
        Me.lblSMTPServer.Text = "SMTP Server"
        '
        'chkEnableEmailing
        '
        Me.chkEnableEmailing.AutoSize = True
        Me.chkEnableEmailing.Location = New System.Drawing.Point(6, 3)
        Me.chkEnableEmailing.Name = "chkEnableEmailing"
        Me.chkEnableEmailing.Size = New System.Drawing.Size(85, 17)
        Me.chkEnableEmailing.TabIndex = 0
        Me.chkEnableEmailing.Text = "Enable Email"
        Me.chkEnableEmailing.UseVisualStyleBackColor = True
        '
        'chkLogEmail
        '
        Me.chkLogEmail.AutoSize = True
        Me.chkLogEmail.Location = New System.Drawing.Point(97, 3)
        Me.chkLogEmail.Name = "chkLogEmail"
        Me.chkLogEmail.Size = New System.Drawing.Size(105, 17)
        Me.chkLogEmail.TabIndex = 1
        Me.chkLogEmail.Text = "Enable Email Log"
        Me.chkLogEmail.UseVisualStyleBackColor = True
        '
        'tbEmail
        '
        Me.tbEmail.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbEmail.Location = New System.Drawing.Point(131, 100)
        Me.tbEmail.Name = "tbEmail"
        Me.tbEmail.Size = New System.Drawing.Size(244, 20)
        Me.tbEmail.TabIndex = 9
        '
        'lblServiceNotificationsEmail
        '
        Me.lblServiceNotificationsEmail.AutoSize = True
        Me.lblServiceNotificationsEmail.Location = New System.Drawing.Point(23, 104)
        Me.lblServiceNotificationsEmail.Name = "lblServiceNotificationsEmail"
        Me.lblServiceNotificationsEmail.Size = New System.Drawing.Size(93, 13)
        Me.lblServiceNotificationsEmail.TabIndex = 8
        Me.lblServiceNotificationsEmail.Text = "Notifications Email"
        '
        'ButtonSendTestEmail
        '
        Me.ButtonSendTestEmail.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSendTestEmail.Location = New System.Drawing.Point(275, 179)
        Me.ButtonSendTestEmail.Name = "ButtonSendTestEmail"
        Me.ButtonSendTestEmail.Size = New System.Drawing.Size(100, 23)
        Me.ButtonSendTestEmail.TabIndex = 15
        Me.ButtonSendTestEmail.Text = "Send Test Email"
        Me.ButtonSendTestEmail.UseVisualStyleBackColor = True
        '
        'LblTimes
        '
        Me.LblTimes.AutoSize = True
        Me.LblTimes.Location = New System.Drawing.Point(215, 129)
        Me.LblTimes.Name = "LblTimes"
        Me.LblTimes.Size = New System.Drawing.Size(40, 13)
        Me.LblTimes.TabIndex = 12
        Me.LblTimes.Text = "time(s)"
        '
        'txtTimes
        '
        Me.txtTimes.Location = New System.Drawing.Point(131, 126)
        Me.txtTimes.Name = "txtTimes"
        Me.txtTimes.Size = New System.Drawing.Size(78, 20)
        Me.txtTimes.TabIndex = 11
        '
        'LblRetry
        '
        Me.LblRetry.AutoSize = True
        Me.LblRetry.Location = New System.Drawing.Point(23, 129)
        Me.LblRetry.Name = "LblRetry"
        Me.LblRetry.Size = New System.Drawing.Size(61, 13)
        Me.LblRetry.TabIndex = 10
        Me.LblRetry.Text = "Retry email"
        '
        'CheckBoxForceEmails
        '
        Me.CheckBoxForceEmails.AutoSize = True
        Me.CheckBoxForceEmails.Location = New System.Drawing.Point(6, 154)
        Me.CheckBoxForceEmails.Name = "CheckBoxForceEmails"
        Me.CheckBoxForceEmails.Size = New System.Drawing.Size(119, 17)
        Me.CheckBoxForceEmails.TabIndex = 13
        Me.CheckBoxForceEmails.Text = "Force all e-mails to:"
        Me.CheckBoxForceEmails.UseVisualStyleBackColor = True
        '
        'TextBoxForceEmails
        '
        Me.TextBoxForceEmails.Location = New System.Drawing.Point(131, 152)
        Me.TextBoxForceEmails.Name = "TextBoxForceEmails"
        Me.TextBoxForceEmails.Size = New System.Drawing.Size(244, 20)
        Me.TextBoxForceEmails.TabIndex = 14
        '
        'EmailSettingsUC
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TextBoxForceEmails)
        Me.Controls.Add(Me.CheckBoxForceEmails)
        Me.Controls.Add(Me.LblTimes)
        Me.Controls.Add(Me.txtTimes)
        Me.Controls.Add(Me.LblRetry)
        Me.Controls.Add(Me.ButtonSendTestEmail)
        Me.Controls.Add(Me.tbEmail)
        Me.Controls.Add(Me.lblServiceNotificationsEmail)
        Me.Controls.Add(Me.chkLogEmail)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.lblPassword)
        Me.Controls.Add(Me.txtUsername)
        Me.Controls.Add(Me.lblSMTPUsername)
        Me.Controls.Add(Me.txtSMTPServer)
        Me.Controls.Add(Me.lblSMTPServer)
        Me.Controls.Add(Me.chkEnableEmailing)
        Me.Name = "EmailSettingsUC"
        Me.Size = New System.Drawing.Size(378, 210)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents txtUsername As System.Windows.Forms.TextBox
    Friend WithEvents lblSMTPUsername As System.Windows.Forms.Label
    Friend WithEvents txtSMTPServer As System.Windows.Forms.TextBox
    Friend WithEvents lblSMTPServer As System.Windows.Forms.Label
    Friend WithEvents chkEnableEmailing As System.Windows.Forms.CheckBox
    Friend WithEvents chkLogEmail As System.Windows.Forms.CheckBox
    Private WithEvents tbEmail As System.Windows.Forms.TextBox
    Friend WithEvents lblServiceNotificationsEmail As System.Windows.Forms.Label
    Friend WithEvents ButtonSendTestEmail As System.Windows.Forms.Button
    Friend WithEvents LblTimes As System.Windows.Forms.Label
    Friend WithEvents txtTimes As HelperLibrary.NumbersOnlyTextBox
    Friend WithEvents LblRetry As System.Windows.Forms.Label
    Friend WithEvents CheckBoxForceEmails As System.Windows.Forms.CheckBox
    Friend WithEvents TextBoxForceEmails As System.Windows.Forms.TextBox

End Class
