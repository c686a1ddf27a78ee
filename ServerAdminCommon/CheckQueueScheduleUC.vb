' Settings page that shows the schedule attached to the dispatch-queue schedule action and lets
' the user edit it in a dialog. LoadData looks up that schedule action, keeps the first row's
' schedule key in scheduleSys, and then fetches that schedule's description for the text box. The
' schedule button passes scheduleSys to DefineScheduleForm, and it is enabled only once both
' lookups return data. SaveData writes nothing itself and only clears the dirty and restart flags.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports DACommon
Imports HelperLibrary
Imports GlobalLibrary


Public Class CheckQueueScheduleUC
    Implements IValidatedUserControl

#Region "Events"
    Public Event ValueChanged As EventHandler
#End Region

#Region "Variables"
    Public blnChanged As Boolean
    Public blnLoadingData As Boolean
    Private dsActionData As DataSet
    ''' <summary>
    ''' Key of the schedule found by LoadData. It is -1 until a lookup succeeds, and the click
    ''' handler ignores any value of zero or below.
    ''' </summary>
    Private scheduleSys As Integer = -1

#End Region

#Region "Main Methods"
    Public Sub LoadData() Implements IValidatedUserControl.LoadData
        Dim dsData As DataSet
        Dim objCheck As Object = Nothing
        Dim arlParameters As ArrayList(Of Item)

        blnLoadingData = True

        ' The button and text box are reset first, so a failed lookup leaves the button disabled
        ' and the box empty.
        btnSchedules.Enabled = False
        tbSchedule.Clear()
        arlParameters = New ArrayList(Of Item)
        ' Filters schedule actions by the dispatch-queue action type, passed as its integer value.
        arlParameters.Add(New Item("ScheduleActionTypeSys", CType(CommonDataAccess.ScheduleActionType.DispatchQueue, Integer)))
        dsData = CommonData.DataAccess.GetScheduleAction(arlParameters, True)
        If Not dsData Is Nothing Then 'just take the first one
            arlParameters.Clear()
            ' Stored before the second query, so scheduleSys keeps this key even when the schedule
            ' lookup returns nothing and the button stays disabled.
            scheduleSys = Convert.ToInt32(dsData.Tables(0).Rows(0)("ScheduleSys"))
            arlParameters.Add(New Item("ScheduleSys", scheduleSys))
            dsData = CommonData.DataAccess.GetSchedule(arlParameters, True)
            If Not dsData Is Nothing Then
                tbSchedule.Text = Convert.ToString(dsData.Tables(0).Rows(0)("Description"))
                btnSchedules.Enabled = True
            End If
        End If

        blnLoadingData = False

    End Sub

    Public Sub SaveData() Implements IValidatedUserControl.SaveData
        ' Nothing is written here. A pending change only resets the flags, and when nothing
        ' changed the restart flag is left as it is.
        If blnChanged Then
            blnChanged = False
            Me.RequiresRestart = False
        End If

    End Sub

    Public Function ValidateControl() As Boolean Implements IValidatedUserControl.ValidateControl
        Return True 'overridable for those who want to perform data validation
    End Function

    Private Sub CheckQueueScheduleUC_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            CommonData.SetDefaultFonts(Me)
            If Me.DesignMode Then
                Exit Sub
            End If

            btnSchedules.Image = My.Resources.Resources.ClockSchedule16
            LoadData()

        Catch ex As Exception
            AdvMessageBoxExt.Show(ex, "Error")
        End Try
    End Sub
#End Region

    Private Sub OriginalDataChanged()
        If blnLoadingData Then Return
        blnChanged = True
        RaiseEvent ValueChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Marks the page as needing a restart. Like OriginalDataChanged, it is ignored while LoadData
    ''' is filling the controls.
    ''' </summary>
    Private Sub OriginalDataRequireRestart()
        If blnLoadingData Then Return
        Me.RequiresRestart = True
    End Sub

    Private _requiresRestart As Boolean = False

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

    Private Sub btnSchedules_Click(sender As System.Object, e As System.EventArgs) Handles btnSchedules.Click
        Try
            If scheduleSys <= 0 Then Return
            Using dfForm As New DefineScheduleForm
                With dfForm
                    .scheduleSys = scheduleSys
                    ' The text box is updated only on OK, using the description the dialog
                    ' exposes. Cancelling leaves the current text unchanged.
                    If .ShowDialog = DialogResult.OK Then
                        tbSchedule.Text = dfForm.ScheduleDescription
                    End If
                End With
            End Using
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub


End Class
