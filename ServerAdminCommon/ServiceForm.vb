' Lets the user pick one of the local Windows services whose display name starts with the custom
' service name, control it through the embedded scService control, and edit a parameter string
' stored per service in a settings object. Load fills the control and restores the last parameter.
' Edits go through scService_Changed, which pushes the trimmed text into the control and enables
' OK unless bLoading is set. OK saves through the control and stores the parameter, and closing
' with unsaved edits asks for confirmation.
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Linq
Imports System.ServiceProcess
Imports HelperLibrary
Imports GlobalLibrary
Imports DACommon
Public Partial Class ServiceForm
    Inherits Form
    Public Sub New()

        Me.InitializeComponent()

    End Sub

    ''' <summary>
    ''' Starts True so change events raised before and during load are not counted as user edits.
    ''' </summary>
    Private bLoading As Boolean = True
    ''' <summary>
    ''' Set by user edits and cleared by OK or a confirmed close; FormClosing prompts only while it
    ''' is True.
    ''' </summary>
    Private blnChanged As Boolean = False
    ''' <summary>
    ''' Replaced whenever the selected service changes, so the parameter is read and written for the
    ''' current service.
    ''' </summary>
    Private settings As DACommonSettings

    Private Sub ServiceForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try
            ' designer fix
            If Me.DesignMode Then
                Return
            End If

            CommonData.SetDefaultFonts(Me)

            bLoading = True
            ' windows
            Me.Icon = My.Resources.SettingsAlt

            ' buttons
            scService.btnStart.Image = My.Resources.Play16
            scService.btnStart.ImageAlign = ContentAlignment.MiddleLeft
            scService.btnStop.Image = My.Resources.Stop16
            scService.btnStop.ImageAlign = ContentAlignment.MiddleLeft
            scService.btnRestart.Image = My.Resources.Restart16
            scService.btnRestart.ImageAlign = ContentAlignment.MiddleLeft

            Me.Text = CStr(CommonData.GenerateWindowTitle(ServerForm.ServiceControlPanel, Nothing, Nothing))

            ' Filters on display name and sorts by service name, but the array holds display
            ' names.
            scService.Services = ServiceController.GetServices().Where(Function(service) service.DisplayName.StartsWith(CommonData.CustomActions.ServiceName)).OrderBy(Function(service) service.ServiceName).[Select](Function(service) service.DisplayName).ToArray()

            ' Set after Services so the control already has its list when the current service is
            ' assigned.
            scService.Service = CommonData.Controller

            settings = CommonData.CustomActions.GetSettingsObject(scService.DisplayName)

            ' This raises TextChanged, but bLoading is still True, so OK stays disabled.
            TextBoxParameters.Text = settings.LastParameterForService

            btnOk.Enabled = False

        Catch ex As Exception
            AdvMessageBoxExt.Show(ex, "Error")
        End Try
        ' Cleared outside the Try so later edits are tracked even if loading failed.
        bLoading = False
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Try
            Close()
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex, "Error")
        End Try
    End Sub


    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click
        Try
            scService.Save()
            blnChanged = False
            btnOk.Enabled = False

            ' Stored only after Save succeeds; if Save throws, blnChanged stays True and the
            ' parameter is not saved.
            settings.LastParameterForService = TextBoxParameters.Text.Trim()

        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub


    Private Sub btnSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CommonData.OpenSettingsForm(True)
    End Sub

    Private Sub ServiceForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Try
            ' Closing the form ends the whole process when it was started as the service control
            ' panel.
            If ApplicationStarter.OpenServiceCP Then
                Environment.[Exit](0)
            End If
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnHelp.Click
        Try
            CommonData.CustomActions.OpenHelp("service.htm")
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    Private Sub scService_Changed(ByVal sender As Object, ByVal e As EventArgs) Handles scService.Changed, TextBoxParameters.TextChanged
        Try
            ' Runs even while loading, so the control always holds the same trimmed text as the
            ' box.
            scService.Parameters = TextBoxParameters.Text.Trim()

            If Not bLoading Then
                blnChanged = True
                btnOk.Enabled = True
            End If
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    Private Sub ServiceForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Starts from the incoming Cancel value, so a cancellation already set is kept; answering
        ' No keeps the form open.
        Dim flag = e.Cancel
        If blnChanged Then
            If MessageBox.Show("Are you sure you want to lose your changes?", "Confirm Cancel", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.No Then
                flag = True
            Else
                blnChanged = False
            End If
        End If
        e.Cancel = flag
    End Sub

    Private Sub scService_SelectedServiceChanged(ByVal sender As Object, ByVal e As EventArgs) Handles scService.SelectedServiceChanged
        Try
            settings = CommonData.CustomActions.GetSettingsObject(scService.DisplayName)
            DACommon.DACommonSettings.ClearCache()

            ' Setting the text for the newly selected service must not mark the form as changed;
            ' Finally clears the flag even if loading fails.
            bLoading = True

            TextBoxParameters.Text = settings.LastParameterForService
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        Finally
            bLoading = False
        End Try
    End Sub
End Class
