''' <summary>
''' A user control that edits the database server, name, username and password and persists them
''' through CommonData.DataAccess.Settings. On load, LoadData fills the text boxes while
''' blnLoadingData is set, so the resulting TextChanged events are not counted as edits. Any later
''' edit sets blnChanged and RequiresRestart and raises ValueChanged. SaveData writes the settings
''' only when blnChanged is set and then clears both flags. ValidateControl and ShowErrorMessage
''' apply the same required-field checks, and the test button checks the values currently entered
''' without saving them.
''' </summary>
Public Class ServerSettingsUC
    Implements IValidatedUserControl

#Region "Interface"

    Public Event ValueChanged As EventHandler

    Public Function ValidateControl() As Boolean Implements IValidatedUserControl.ValidateControl

        ' Server, database and username must contain non-whitespace text; the password may be
        ' blank.
        If tbEBDatabase.Text.Trim.Length > 0 AndAlso tbEBServer.Text.Trim.Length > 0 AndAlso tbEBUsername.Text.Trim.Length > 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Sub SaveData() Implements IValidatedUserControl.SaveData

        ' If SetDBSettings throws, the lines after it are skipped, so both flags stay set and a
        ' later SaveData tries the write again.
        If Me.blnChanged Then

            ' Save database settings
            CommonData.DataAccess.Settings.SetDBSettings(tbEBServer.Text.Trim(), tbEBDatabase.Text.Trim(), tbEBUsername.Text.Trim(), tbEBPassword.Text)
            blnChanged = False

            RequiresRestart = False

        End If

    End Sub

    ''' <summary>
    ''' Setting the Text properties below fires the TextChanged handler, and this flag makes that
    ''' handler ignore those events.
    ''' </summary>
    Public Sub LoadData() Implements IValidatedUserControl.LoadData
        ' Indicate loading
        blnLoadingData = True

        ' Get current database settings
        tbEBServer.Text = CommonData.DataAccess.Settings.DBServer
        tbEBUsername.Text = CommonData.DataAccess.Settings.DBUsername
        tbEBDatabase.Text = CommonData.DataAccess.Settings.DBName
        tbEBPassword.Text = CommonData.DataAccess.Settings.DBPassword

        ' Reset flags
        blnLoadingData = False
    End Sub

#End Region

#Region "Variables"

    Public blnChanged As Boolean
    Dim blnLoadingData As Boolean
    Private _requiresRestart As Boolean = False

#End Region

#Region "Button Click"

    Private Sub btnEBTestConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEBTestConnection.Click
        Try
            UseWaitCursor = True
            Dim strMessage As String
            Dim strCaption As String
            Dim adversarialMessageBoxIcon As HelperLibrary.AdvMessageBoxIcon
            ' The raw text box values are passed here, whereas SaveData trims server, database and
            ' username before storing them.
            If DACommon.CommonDataAccess.TestConnection(tbEBServer.Text, tbEBDatabase.Text, tbEBUsername.Text, tbEBPassword.Text) Then
                strMessage = "Test connection succeeded."
                strCaption = "Information"
                adversarialMessageBoxIcon = HelperLibrary.AdvMessageBoxIcon.Information
            Else
                strMessage = "Test connection failed."
                strCaption = "Error"
                adversarialMessageBoxIcon = HelperLibrary.AdvMessageBoxIcon.Error
            End If
            AdvMessageBoxExt.Show(strMessage, strCaption, adversarialMessageBoxIcon, True)
        Catch ex As Exception
            ' An exception from the test is shown wrapped in an exception carrying the same
            ' failure text, with the original as its inner exception.
            AdvMessageBoxExt.Show(New Exception("Test connection failed.", ex), "Error", HelperLibrary.AdvMessageBoxIcon.Error, True)
        Finally
            ' Runs on success, failure and exception alike, so the wait cursor is always cleared.
            UseWaitCursor = False
        End Try
    End Sub

#End Region

#Region "Setup Form"

    ' Load user control data
    Private Sub ServerSettingsUC_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try

            ' Fonts are applied before the design-mode exit, so the designer also shows them,
            ' while LoadData runs only at run time.
            CommonData.SetDefaultFonts(Me)

            ' Check if in design mode
            If Me.DesignMode Then Exit Sub

            LoadData()
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex, "Error")
        End Try
    End Sub

#End Region

#Region "Text Changes"

    ' Data changed
    Private Sub tbEBServer_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbEBDatabase.TextChanged, tbEBServer.TextChanged, tbEBUsername.TextChanged, tbEBPassword.TextChanged
        OriginalDataChanged()
    End Sub

    ' Raise data changed event
    Private Sub OriginalDataChanged()
        ' Without this guard, filling the fields in LoadData would mark unedited settings as
        ' changed and needing a restart.
        If Not blnLoadingData Then
            Me.blnChanged = True
            Me.RequiresRestart = True

            RaiseEvent ValueChanged(Me, EventArgs.Empty)
        End If
    End Sub

    Public Sub ShowErrorMessage() Implements IValidatedUserControl.ShowErrorMessage

        ' Checked in the same order as the form fields; only the first missing field is reported,
        ' and nothing is shown when all are present.
        If tbEBServer.Text.Trim.Length = 0 Then
            AdvMessageBoxExt.Show("Database Server is required.", "Error", HelperLibrary.AdvMessageBoxIcon.Error, True)
        ElseIf tbEBDatabase.Text.Trim.Length = 0 Then
            AdvMessageBoxExt.Show("Database name is required.", "Error", HelperLibrary.AdvMessageBoxIcon.Error, True)
        ElseIf tbEBUsername.Text.Trim.Length = 0 Then
            AdvMessageBoxExt.Show("Username is required.", "Error", HelperLibrary.AdvMessageBoxIcon.Error, True)
        End If

    End Sub

    Public Property RequiresRestart As Boolean Implements IValidatedUserControl.RequiresRestart
        Get
            Return _requiresRestart
        End Get
        Set(value As Boolean)
            _requiresRestart = value
        End Set
    End Property

#End Region

End Class
