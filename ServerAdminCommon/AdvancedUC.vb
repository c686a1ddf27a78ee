' Settings page for tray, message and schedule-logging options that a host drives through the
' validated-control contract to load, validate and save it. When the page loads, LoadData copies
' the stored settings into the check boxes. Each user edit goes through the CheckedChanged handler
' to OriginalDataChanged, which marks the page dirty and raises ValueChanged. SaveData then writes
' the check box states back to the shared settings and starts or disables the tray behaviour to
' match.
Imports System.Drawing
Imports System.Windows.Forms
Imports DACommon
Imports HelperLibrary
Imports GlobalLibrary


Public Class AdvancedUC
    Implements IValidatedUserControl

#Region "Events"
    Public Event ValueChanged As EventHandler
#End Region

#Region "Variables"

    ''' <summary>
    ''' Set by OriginalDataChanged and cleared by SaveData. While it is False, SaveData writes
    ''' nothing unless the settings report a first run.
    ''' </summary>
    Public blnChanged As Boolean
    ''' <summary>
    ''' True only while LoadData fills the check boxes, so the CheckedChanged events this fires are
    ''' not counted as user edits.
    ''' </summary>
    Protected blnLoadingData As Boolean
#End Region


#Region "Main Methods"
    Public Overridable Sub SaveData() Implements IValidatedUserControl.SaveData
        ' On a first run the current check box states are saved even if the user changed nothing.
        If blnChanged OrElse CommonData.DataAccess.Settings.FirstRun Then
            'write to the database
            CommonData.DataAccess.Settings.SuppressMessages = chkSuppressMessages.Checked
            CommonData.DataAccess.Settings.ShowInTray = chkStartinTray.Checked
            ' Dispatch-queue logging is turned off on every save, whatever the check boxes show.
            CommonData.DataAccess.Settings.LogDispatchQueueEnabled = False
            CommonData.DataAccess.Settings.LogScheduleEnabled = chkLogSchedule.Checked

            DACommonSettings.ShowTrayIcon = chkStartinTray.Checked
            ' Enabling the tray starts the tray process at once, while disabling it clears AutoRun
            ' instead.
            If CommonData.DataAccess.Settings.ShowInTray Then
                CommonData.StartTrayProcess()
            Else
                CommonData.DataAccess.Settings.AutoRun = ""
            End If

            blnChanged = False
        End If

    End Sub

    ''' <summary>
    ''' Posts WM_CLOSE to the given window handle and does not wait for the window to handle it. It
    ''' returns True so that a window enumeration calling it goes on to the next window. lParam is
    ''' not used.
    ''' </summary>
    Shared Function EnumThreadCallback(ByVal hWnd As IntPtr, ByVal lParam As IntPtr) As Boolean
        Dim blnReturnValue As Boolean = True
        User32.PostMessage(hWnd, User32.WindowMessage.WM_CLOSE, IntPtr.Zero, IntPtr.Zero)
        Return (blnReturnValue)
    End Function

    Public Overridable Function ValidateControl() As Boolean Implements IValidatedUserControl.ValidateControl
        Return True 'overridable for those who want to perform data validation
    End Function

    Protected Sub AdvancedUC_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Fonts are applied even in the designer, and only the data loading is skipped there.
            CommonData.SetDefaultFonts(Me)
            If Me.DesignMode Then
                Exit Sub
            End If
            LoadData()
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex, "Error")
        End Try
    End Sub

    Public Overridable Sub LoadData() Implements IValidatedUserControl.LoadData

        blnLoadingData = True

        chkSuppressMessages.Checked = CommonData.DataAccess.Settings.SuppressMessages
        chkStartinTray.Checked = CommonData.DataAccess.Settings.ShowInTray
        chkLogSchedule.Checked = CommonData.DataAccess.Settings.LogScheduleEnabled

        blnLoadingData = False

    End Sub


#End Region

#Region "Internal Event Methods"
    Protected Sub Control_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSuppressMessages.CheckedChanged, chkLogSchedule.CheckedChanged, chkStartinTray.CheckedChanged
        OriginalDataChanged()
    End Sub
#End Region

    Private _requiresRestart As Boolean = False

    Private Sub OriginalDataChanged()
        If blnLoadingData Then Return
        blnChanged = True
        RaiseEvent ValueChanged(Me, EventArgs.Empty)
    End Sub

    Public Property RequiresRestart As Boolean Implements IValidatedUserControl.RequiresRestart
        Get
            Return _requiresRestart
        End Get
        Set(value As Boolean)
            _requiresRestart = value
        End Set
    End Property

    ''' <summary>
    ''' shows the error message to the user
    ''' </summary>
    Public Sub ShowErrorMessage() Implements IValidatedUserControl.ShowErrorMessage

    End Sub
End Class
