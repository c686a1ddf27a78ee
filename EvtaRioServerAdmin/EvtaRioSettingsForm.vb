''' <summary>The settings window, with the advanced settings on its Advanced tab; Save validates, saves and restarts the service when that is needed.</summary>
Public Class EvtaRioSettingsForm
    Inherits SettingsForm

    Private ReadOnly advanced As New AdvancedUC() With {.Dock = DockStyle.Fill}

    Public Sub New()
        tabPageAdvanced.Controls.Add(advanced)
        AddHandler advanced.ValueChanged, AddressOf settings_ValueChanged
        AddHandler btnSave.Click, AddressOf btnSave_Click
        ' The advanced data is loaded when the form loads, not in the constructor.
        AddHandler Load, Sub() advanced.LoadData()
    End Sub

    Public Overrides Function Valid() As Boolean
        If Not MyBase.Valid() Then Return False
        ' The base settings are checked first. When the advanced ones fail, their tab is brought
        ' forward before the message, so the message appears over the tab it concerns.
        If advanced.ValidateControl() Then Return True
        tabSettings.SelectedTab = tabPageAdvanced
        advanced.ShowErrorMessage()
        Return False
    End Function

    Public Overrides Sub SaveData()
        MyBase.SaveData()
        advanced.SaveData()
    End Sub

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If Not Valid() Then Exit Sub
            Dim restartNeeded As Boolean = CheckRestartRequired() OrElse advanced.RequiresRestart
            SaveData()
            ' FirstRun is read before it is cleared, so the first save always restarts the
            ' service, which starts nothing else while FirstRun is set.
            Dim firstRun As Boolean = CommonData.DataAccess.Settings.FirstRun
            CommonData.DataAccess.Settings.FirstRun = False
            If restartNeeded OrElse firstRun Then Restart() Else RefreshRegistryKeys()
            ' Reached only when every step succeeded. After an exception the changes stay marked
            ' and Save stays enabled.
            blnChanged = False
            btnSave.Enabled = False
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    Protected Overrides Sub btnHelp_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            CommonData.CustomActions.OpenHelp(GlobalLibrary.HelpPage.Settings)
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub
End Class
