' Edits the e-mail and SMTP settings held in CommonData.DataAccess.Settings. LoadData copies the
' stored values into the controls with change tracking paused, and later edits mark the control as
' changed and raise ValueChanged. SaveData writes the values back only after such an edit.
' ValidateControl gives a pass/fail result and ShowErrorMessage explains the failure and focuses
' the field at fault. The test button applies the same validation, resolves the server name
' through DNS and then sends a real message.
Imports System.Text.RegularExpressions
Imports System.Net.Mail

Public Class EmailSettingsUC
    Inherits System.Windows.Forms.UserControl
    Implements IValidatedUserControl

    Public Event ValueChanged As EventHandler

    ''' <summary>
    ''' Set by OriginalDataChanged and cleared by SaveData, so a save with no edits writes nothing.
    ''' </summary>
    Public blnChanged As Boolean
    ''' <summary>
    ''' True only while LoadData fills the controls, so the change events this raises are not
    ''' counted as user edits.
    ''' </summary>
    Private blnLoadingData As Boolean
    Private _requiresRestart As Boolean = False
    Private Sub EnableDisableControls()
        txtSMTPServer.Enabled = chkEnableEmailing.Checked
        txtUsername.Enabled = chkEnableEmailing.Checked
        txtPassword.Enabled = chkEnableEmailing.Checked
        chkLogEmail.Enabled = chkEnableEmailing.Checked
        tbEmail.Enabled = chkEnableEmailing.Checked
        ButtonSendTestEmail.Enabled = chkEnableEmailing.Checked
        txtTimes.Enabled = chkEnableEmailing.Checked
        CheckBoxForceEmails.Enabled = chkEnableEmailing.Checked
        ' The force address box is enabled only when both boxes are ticked. With e-mailing on and
        ' forcing off, it stays disabled.
        TextBoxForceEmails.Enabled = chkEnableEmailing.Checked AndAlso CheckBoxForceEmails.Checked
    End Sub
    Public Sub LoadData() Implements IValidatedUserControl.LoadData
        blnLoadingData = True
        chkEnableEmailing.Checked = CommonData.DataAccess.Settings.SMTPEnabled
        chkLogEmail.Checked = CommonData.DataAccess.Settings.LogEmailEnabled
        txtSMTPServer.Text = CommonData.DataAccess.Settings.SMTPServer
        txtUsername.Text = CommonData.DataAccess.Settings.SMTPUsername
        txtPassword.Text = CommonData.DataAccess.Settings.SMTPPassword
        tbEmail.Text = CommonData.DataAccess.Settings.ServiceNotificationsEmail
        txtTimes.Text = CommonData.DataAccess.Settings.EmailRetryNumberAfterFailure
        TextBoxForceEmails.Text = CommonData.DataAccess.Settings.ForceEmailsAddress
        CheckBoxForceEmails.Checked = CommonData.DataAccess.Settings.ForceEmailsToAddress
        ' Called directly because chkEnableEmailing.CheckedChanged fires only when the loaded
        ' value differs from the current one.
        EnableDisableControls()
        blnLoadingData = False
    End Sub
    Public Sub SaveData() Implements IValidatedUserControl.SaveData
        If blnChanged = True Then
            CommonData.DataAccess.Settings.LogEmailEnabled = chkLogEmail.Checked
            CommonData.DataAccess.Settings.SMTPEnabled = chkEnableEmailing.Checked
            ' The server, user name, password and notification address are trimmed and stored in
            ' one call. The retry count and force address below are stored as entered.
            CommonData.DataAccess.Settings.SetSMTPSettings(txtSMTPServer.Text.Trim, txtUsername.Text.Trim, txtPassword.Text.Trim, tbEmail.Text.Trim)
            CommonData.DataAccess.Settings.EmailRetryNumberAfterFailure = txtTimes.Text
            CommonData.DataAccess.Settings.ForceEmailsAddress = TextBoxForceEmails.Text
            CommonData.DataAccess.Settings.ForceEmailsToAddress = CheckBoxForceEmails.Checked
            blnChanged = False
        End If
    End Sub

    Public Function ValidateControl() As Boolean Implements IValidatedUserControl.ValidateControl
        ' When e-mailing is off, the other fields are not checked at all.
        If Not chkEnableEmailing.Checked Then Return True
        ' AndAlso binds tighter than OrElse, so this fails in three cases: a non-empty
        ' notification address that does not match the pattern, an empty server, or a ticked force
        ' box with a non-matching force address. An empty notification address passes.
        If tbEmail.Text.Trim.Length <> 0 AndAlso Not Regex.IsMatch(tbEmail.Text.Trim, "^([0-9a-zA-Z]([-\.\w]*[0-9a-zA-Z])*@([0-9a-zA-Z][-\w]*[0-9a-zA-Z]\.)+[a-zA-Z]{2,9})$") OrElse String.IsNullOrEmpty(txtSMTPServer.Text.Trim) OrElse (CheckBoxForceEmails.Checked AndAlso Not Regex.IsMatch(TextBoxForceEmails.Text.Trim, "^([0-9a-zA-Z]([-\.\w]*[0-9a-zA-Z])*@([0-9a-zA-Z][-\w]*[0-9a-zA-Z]\.)+[a-zA-Z]{2,9})$")) Then Return False
        Return True
    End Function

    Private Sub EmailSettingsUC_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            CommonData.SetDefaultFonts(Me)
            ' Fonts are set even in the designer, but stored settings are loaded only at run time.
            If Me.DesignMode = True Then Exit Sub
            LoadData()
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex, "Error")
        End Try
    End Sub

    Private Sub chkEnableEmailing_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkEnableEmailing.CheckedChanged
        OriginalDataChanged()
        EnableDisableControls()
    End Sub

    ''' <summary>
    ''' Shared by every edit handler. It does nothing during LoadData, so loading alone never counts
    ''' as a change.
    ''' </summary>
    Private Sub OriginalDataChanged()
        If blnLoadingData = False Then
            blnChanged = True
            RaiseEvent ValueChanged(Me, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' A single handler tracks changes for all the text boxes and the force check box.
    ''' </summary>
    Private Sub txtSMTPServer_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSMTPServer.TextChanged, txtUsername.TextChanged, txtPassword.TextChanged, txtTimes.TextChanged, CheckBoxForceEmails.CheckedChanged, TextBoxForceEmails.TextChanged, tbEmail.TextChanged
        OriginalDataChanged()
    End Sub

    Public Sub ShowErrorMessage() Implements IValidatedUserControl.ShowErrorMessage
        If chkEnableEmailing.Checked Then
            If String.IsNullOrEmpty(txtSMTPServer.Text.Trim) Then
                AdvMessageBoxExt.Show("SMTP Server is required.", "Error", HelperLibrary.AdvMessageBoxIcon.Error, True)
                txtSMTPServer.Focus()
                Exit Sub
            End If
            ' There is no Exit Sub after this check, so the force address check below still runs.
            ' Two messages can appear in turn.
            If tbEmail.Text.Trim.Length > 0 AndAlso Not System.Text.RegularExpressions.Regex.IsMatch(tbEmail.Text.Trim, "^([0-9a-zA-Z]([-\.\w]*[0-9a-zA-Z])*@([0-9a-zA-Z][-\w]*[0-9a-zA-Z]\.)+[a-zA-Z]{2,9})$") Then
                AdvMessageBoxExt.Show("Notification Email is not in correct format.", "Error", HelperLibrary.AdvMessageBoxIcon.Error, True)
                tbEmail.Focus()
            End If
            'Make sure that the Force Emails text is in valid e-mail format
            If CheckBoxForceEmails.Checked AndAlso Not System.Text.RegularExpressions.Regex.IsMatch(TextBoxForceEmails.Text.Trim, "^([0-9a-zA-Z]([-\.\w]*[0-9a-zA-Z])*@([0-9a-zA-Z][-\w]*[0-9a-zA-Z]\.)+[a-zA-Z]{2,9})$") Then
                AdvMessageBoxExt.Show("Force Email is not in correct format.", "Error", HelperLibrary.AdvMessageBoxIcon.Error, True)
                TextBoxForceEmails.Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only stores the value. Nothing in this control sets it.
    ''' </summary>
    Public Property RequiresRestart() As Boolean Implements IValidatedUserControl.RequiresRestart
        Get
            Return _requiresRestart
        End Get
        Set(ByVal value As Boolean)
            _requiresRestart = value
        End Set
    End Property

    Private Sub chkLogEmail_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLogEmail.CheckedChanged
        OriginalDataChanged()
    End Sub

    Private Sub ButtonSendTestEmail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSendTestEmail.Click
        Try
            ' Uses the same rules as a settings save, so a test is never sent from an invalid
            ' form.
            If Not ValidateControl() Then
                ShowErrorMessage()
                Exit Sub
            End If
            ' The lookup runs before the client is built, so an unknown host gets its own message.
            ' Other failures, including send errors, fall to the outer Catch.
            Try
                CheckDns(txtSMTPServer.Text)
            Catch x As Net.Sockets.SocketException
                MessageBox.Show("Mail Server not found", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try
            Using mSmtpClient As New SmtpClient
                mSmtpClient.Host = txtSMTPServer.Text
                mSmtpClient.Credentials = New System.Net.NetworkCredential(txtUsername.Text, txtPassword.Text)
                Using mail As New MailMessage
                    ' The notification address is both sender and recipient, so the test checks
                    ' that address as well as the server.
                    mail.From = New MailAddress(tbEmail.Text)
                    mail.To.Add(tbEmail.Text)
                    mail.Subject = CommonData.CustomActions.ApplicationName & " E-Mail Test"
                    mail.Body = "This is a test e-mail to confirm your SMTP settings and your notifications e-mail is valid"
                    mSmtpClient.Send(mail)
                End Using
            End Using
            MessageBox.Show("A mail has been sent to the notification email address successfully", "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex, "Error", HelperLibrary.AdvMessageBoxIcon.Error, True)
        End Try
    End Sub
    ''' <summary>
    ''' Used only as a check. The resolved entry is discarded, and only a thrown exception matters.
    ''' </summary>
    Private Sub CheckDns(ByVal domainName As String)
        'This will throw a SocketException if the host is not found.
        System.Net.Dns.GetHostEntry(domainName)
    End Sub

    ''' <summary>
    ''' Runs alongside the shared change handler for the same event. It reads only the force box,
    ''' unlike EnableDisableControls, which also reads chkEnableEmailing.
    ''' </summary>
    Private Sub CheckBoxForceEmails_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxForceEmails.CheckedChanged
        Try
            'Enable the text/disable the text based on the force email check box being selected
            TextBoxForceEmails.Enabled = CheckBoxForceEmails.Checked
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex, "Error", HelperLibrary.AdvMessageBoxIcon.Error)
        End Try
    End Sub
End Class
