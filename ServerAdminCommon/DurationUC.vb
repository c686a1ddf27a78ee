''' <summary>
''' A user control for a schedule's duration: a start date picker, an end date picker, and two radio
''' buttons choosing between an end date and no end date. LoadData fills the controls from the first
''' row of the DataSet's first table. GetDurationData reads them back into a ScheduleRecurrentDaily.
''' Any control change sets blnChanged and raises ValueChanged unless a load has set blnLoadingData.
''' </summary>
Public Class DurationUC
    
#Region "Declarations"
    Public blnChanged As Boolean
    Private blnLoadingData As Boolean
    Public Event ValueChanged As EventHandler
#End Region

#Region "Public functions"
    Public Sub LoadData(ByVal dsScheduleData As DataSet)
        ' Loading data is in progress (better than enabling and disabling events)
        blnLoadingData = True

        ' An empty table makes Rows(0) throw; the error is shown in a message box, and the loading
        ' flag is still cleared afterwards.
        Try
            ' Duration
            rbEndDate.Checked = True
            ' A missing column or a null start date leaves dtpStart at its current value.
            If dsScheduleData.Tables(0).Columns.Contains("DurationStartDate") Then
                If dsScheduleData.Tables(0).Rows(0).Item("DurationStartDate") IsNot DBNull.Value Then
                    dtpStart.Value = CDate(dsScheduleData.Tables(0).Rows(0).Item("DurationStartDate"))
                End If
            End If
            ' AndAlso skips the row lookup when the column is absent. Without a usable end date,
            ' no end date is chosen, and the shared CheckedChanged handler disables dtpEnd.
            If dsScheduleData.Tables(0).Columns.Contains("DurationEndDate") AndAlso dsScheduleData.Tables(0).Rows(0).Item("DurationEndDate") IsNot DBNull.Value Then
                rbEndDate.Checked = True
                dtpEnd.Value = CDate(dsScheduleData.Tables(0).Rows(0).Item("DurationEndDate"))
            Else
                rbNoEndDate.Checked = True
            End If
        Catch ex As Exception
            Call AdvMessageBoxExt.Show(ex)
        End Try

        ' Reset loading status
        blnLoadingData = False
    End Sub
    Private Sub OriginalDataChanged()
        If Not blnLoadingData Then
            blnChanged = True
            RaiseEvent ValueChanged(Me, System.EventArgs.Empty)
        End If
    End Sub
    Public Function GetDurationData() As HelperLibrary.ScheduleEngine.ScheduleRecurrentDaily
        Dim scheduleRecurrentDaily As New HelperLibrary.ScheduleEngine.ScheduleRecurrentDaily
        ' Seconds are dropped, so a picker showing 08:30:45 gives 08:30:00.
        scheduleRecurrentDaily.DurationStartDate = New Date(dtpStart.Value.Year, dtpStart.Value.Month, dtpStart.Value.Day, dtpStart.Value.Hour, dtpStart.Value.Minute, 0)
        ' DurationEndDate is assigned only when an end date is chosen.
        If rbEndDate.Checked Then
            scheduleRecurrentDaily.DurationEndDate = New Date(dtpEnd.Value.Year, dtpEnd.Value.Month, dtpEnd.Value.Day, dtpEnd.Value.Hour, dtpEnd.Value.Minute, 0)
        End If

        Return scheduleRecurrentDaily
    End Function
#End Region

#Region "Form and save data events"
    ''' <summary>
    ''' Both radio buttons share this handler, so dtpEnd is enabled only while an end date is
    ''' chosen.
    ''' </summary>
    Private Sub rbEndDate_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbEndDate.CheckedChanged, rbNoEndDate.CheckedChanged
        dtpEnd.Enabled = rbEndDate.Checked
        Call OriginalDataChanged()
    End Sub
    Private Sub dtpStart_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpStart.ValueChanged, dtpEnd.ValueChanged
        Call OriginalDataChanged()
    End Sub
    Public Sub LoadInitialValues()
        ' This keeps the default no-end-date choice from marking the control as changed.
        blnLoadingData = True
        rbNoEndDate.Checked = True
        blnLoadingData = False
    End Sub
    Private Sub DurationUC_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        CommonData.SetDefaultFonts(Me)
    End Sub
#End Region

End Class
