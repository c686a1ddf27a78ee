' A Windows Forms user control for editing a schedule's daily frequency: either one time of day,
' or a repeat interval in minutes or hours between a start and an end time. LoadDailyFrequencyData
' first resets the controls through LoadInitialValues, then fills them from row 0 of table 0.
' GetDailyFreqData reads the controls back into a ScheduleRecurrentDaily. While controls are set
' in code, blnLoadingData is True, so only later edits mark blnChanged and raise ValueChanged.
#Region " Namespaces "

#End Region

Public Class DailyFrequencyUC

#Region " Fields "
    Public blnChanged As Boolean
    Private blnLoadingData As Boolean
    ''' <summary>
    ''' Hours and Minutes are item indexes in cbMH: index 0 means hours and index 1 means minutes.
    ''' </summary>
    Private Hours As Integer = 0
    Private Minutes As Integer = 1
#End Region

#Region " State Events "

    ''' <summary>
    ''' Fires when rbOnce becomes checked and when it becomes unchecked, so the once-time picker and
    ''' the interval controls are always enabled opposite to each other.
    ''' </summary>
    Private Sub rbOnce_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbOnce.CheckedChanged
        Me.dtpOnce.Enabled = Me.rbOnce.Checked
        Me.numericUpDownMinuteOrHour.Enabled = (Not Me.rbOnce.Checked)
        Me.cbMH.Enabled = (Not Me.rbOnce.Checked)
        Me.dtpStartAt.Enabled = (Not Me.rbOnce.Checked)
        Me.dtpEndAt.Enabled = (Not Me.rbOnce.Checked)
        Me.OriginalDataChanged()
    End Sub

#End Region

#Region " Public Methods "

    Public Sub LoadDailyFrequencyData(ByVal dsScheduleData As DataSet)
        Me.LoadInitialValues()
        Me.blnLoadingData = True

        ' With no dataset, the defaults from LoadInitialValues stay in place.
        If dsScheduleData Is Nothing Then
            Me.blnLoadingData = False
            Return
        End If

        ' If the column is absent, nothing is read and the defaults remain.
        If dsScheduleData.Tables(0).Columns.Contains("DailyFrequencyTypeSys") Then
            ' Any frequency type other than Repeated is loaded as a single daily run.
            If dsScheduleData.Tables(0).Rows(0).Item("DailyFrequencyTypeSys") = HelperLibrary.ScheduleEngine.ScheduleDailyFrequencyType.ScheduleDailyFrequencyType_Repeated Then
                Me.rbEvery.Checked = True
                Dim occursEvery As Integer = dsScheduleData.Tables(0).Rows(0).Item("DailyOccursEvery")
                Dim RemainderMinutes As Integer = 0

                ' An interval is shown in hours only when it is a whole number of hours of at
                ' least one hour. For example, 120 gives quotient 2 and remainder 0, so it shows 2
                ' hours. 90 gives remainder 30, and 30 gives quotient 0, so both stay in minutes.
                If Math.DivRem(occursEvery, 60, RemainderMinutes) > 0 AndAlso RemainderMinutes = 0 Then
                    Me.cbMH.SelectedIndex = 0
                    Me.numericUpDownMinuteOrHour.Text = CStr(occursEvery / 60)
                Else
                    Me.cbMH.SelectedIndex = 1
                    Me.numericUpDownMinuteOrHour.Text = occursEvery
                End If

                Me.dtpStartAt.Value = dsScheduleData.Tables(0).Rows(0).Item("DailyStartTime")
                Me.dtpEndAt.Value = dsScheduleData.Tables(0).Rows(0).Item("DailyEndTime")
            Else
                Me.rbOnce.Checked = True
                Me.dtpOnce.Value = dsScheduleData.Tables(0).Rows(0).Item("DailyOccursOnceTime")
            End If
        End If

        Me.blnLoadingData = False
    End Sub

    Public Function GetDailyFreqData() As HelperLibrary.ScheduleEngine.ScheduleRecurrentDaily
        Dim sd As New HelperLibrary.ScheduleEngine.ScheduleRecurrentDaily

        If Me.rbOnce.Checked Then
            ' Only the time of day is kept; the date part of the picker is dropped.
            sd.DailyOccursOnceTime = New TimeSpan(Me.dtpOnce.Value.Hour, Me.dtpOnce.Value.Minute, Me.dtpOnce.Value.Second)
            sd.DailyFrequencyType = HelperLibrary.ScheduleEngine.ScheduleDailyFrequencyType.ScheduleDailyFrequencyType_Occurred
        Else
            sd.DailyEndTime = New TimeSpan(Me.dtpEndAt.Value.Hour, Me.dtpEndAt.Value.Minute, Me.dtpEndAt.Value.Second)
            sd.DailyStartTime = New TimeSpan(Me.dtpStartAt.Value.Hour, Me.dtpStartAt.Value.Minute, Me.dtpStartAt.Value.Second)
            ' DailyOccursEvery is stored in minutes, so an hour count is scaled by 60. For
            ' example, 3 hours becomes 180.
            Dim i As Integer = Integer.Parse(Me.numericUpDownMinuteOrHour.Value)
            If Me.cbMH.SelectedIndex = Me.Hours Then
                i *= 60
            End If
            sd.DailyOccursEvery = i
            sd.DailyFrequencyType = HelperLibrary.ScheduleEngine.ScheduleDailyFrequencyType.ScheduleDailyFrequencyType_Repeated
        End If

        Return sd
    End Function

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' The single place that marks the control dirty. It is skipped during programmatic loads.
    ''' </summary>
    Private Sub OriginalDataChanged()
        If Not Me.blnLoadingData Then
            Me.blnChanged = True
            RaiseEvent ValueChanged(Me, EventArgs.Empty)
        End If
    End Sub

#End Region

#Region " Control Events "

    Private Sub dtpOnce_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpOnce.ValueChanged, dtpStartAt.ValueChanged, dtpEndAt.ValueChanged
        Me.OriginalDataChanged()
    End Sub

    Private Sub cbMH_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbMH.SelectedIndexChanged
        ' Switching the unit only changes the upper bound, 24 for hours or 60 for minutes; the
        ' current number is not converted.
        If Me.cbMH.SelectedIndex = Me.Hours Then
            Me.numericUpDownMinuteOrHour.Maximum = 24
        ElseIf Me.cbMH.SelectedIndex = Me.Minutes Then
            Me.numericUpDownMinuteOrHour.Maximum = 60
        End If
        Me.OriginalDataChanged()
    End Sub

#End Region

#Region " Public Methods "

    Public Sub LoadInitialValues()
        Me.blnLoadingData = True

        Me.numericUpDownMinuteOrHour.Minimum = 1
        Me.cbMH.SelectedIndex = Hours
        ' The default window runs from today's midnight to 23:59:59.
        Me.dtpEndAt.Value = New Date(Date.Now.Year, Date.Now.Month, Date.Now.Day, 23, 59, 59)
        Me.dtpStartAt.Value = Date.Today
        Me.rbOnce.Checked = True

        Me.blnLoadingData = False
    End Sub

#End Region

#Region " Events "

    Public Event ValueChanged As EventHandler

    Private Sub numericUpDownMinuteOrHour_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles numericUpDownMinuteOrHour.ValueChanged
        Me.OriginalDataChanged()
    End Sub

#End Region

    ''' <summary>
    ''' Font setup failures are shown in a message box instead of stopping the load.
    ''' </summary>
    Private Sub DailyFrequencyUC_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            CommonData.SetDefaultFonts(Me)
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

End Class

#Region " Namespaces "
#End Region
