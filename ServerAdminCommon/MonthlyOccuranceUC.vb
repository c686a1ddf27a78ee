' A Windows Forms control that edits how a schedule repeats monthly, in one of two modes: a day
' number of the month every N months, or an ordinal weekday (chosen in cbOrder and cbWeekdays)
' every N months. LoadMonthlyOccuranceData first resets every input through LoadInitialValues,
' then fills the inputs from the first row of the first table it is given.
' GetMonthlyRecurrentSchedule reads the inputs back into a ScheduleRecurrentMonthly. Edits go
' through OriginalDataChanged, which sets blnChanged and raises ValueChanged, but only while
' blnLoadingData is False, so values set by code are not counted as edits.
Imports HelperLibrary.ScheduleEngine

Public Class MonthlyOccuranceUC

    ''' <summary>
    ''' Set to True on the first edit that is not made by code; nothing in this control sets it back
    ''' to False.
    ''' </summary>
    Public blnChanged As Boolean
    ''' <summary>
    ''' True while code is filling the inputs, so their change handlers do not report an edit.
    ''' </summary>
    Private blnLoadingData As Boolean


    Public Event ValueChanged As EventHandler


    Public Sub LoadMonthlyOccuranceData(ByVal dsScheduleData As DataSet)
        blnLoadingData = True
        Try

            LoadInitialValues()

            ' Any frequency type other than Day falls through to weekday mode.
            Select Case CType(dsScheduleData.Tables(0).Rows(0).Item("MonthlyFrequencyTypeSys"), ScheduleMonthlyFrequencyType)
                Case ScheduleMonthlyFrequencyType.Day
                    rbDay.Checked = True
                    LoadDayData(dsScheduleData)
                Case Else
                    rbThe.Checked = True
                    LoadWeekOrderData(dsScheduleData)
            End Select

        Catch ex As Exception
            ' The exception is not rethrown, so blnLoadingData is still reset below even when
            ' loading fails.
            Call AdvMessageBoxExt.Show(ex)
        End Try
        blnLoadingData = False
    End Sub

    Private Sub LoadDayData(ByVal dsScheduleData As DataSet)
        ' A stored value outside the range set by LoadInitialValues (1–31 for the day, 1–99 for
        ' months) makes this assignment throw, and the caller's Catch handles it.
        numericUpDownDayOfMonth.Value = dsScheduleData.Tables(0).Rows(0).Item("MonthlyDay")
        numericUpDownMonthes1.Value = dsScheduleData.Tables(0).Rows(0).Item("RecursEveryPeriod")
    End Sub

    Private Sub LoadWeekOrderData(ByVal dsScheduleData As DataSet)
        ' SelectedValue is matched against the WeekOrderSys and WeekDaySys columns bound in
        ' LoadWeekOrder and LoadWeekDays.
        cbOrder.SelectedValue = dsScheduleData.Tables(0).Rows(0).Item("MonthlyWeekOrderSys")
        cbWeekdays.SelectedValue = dsScheduleData.Tables(0).Rows(0).Item("SelectedDayCode")

        numericUpDownMonthes2.Value = dsScheduleData.Tables(0).Rows(0).Item("RecursEveryPeriod")
    End Sub

    Public Function GetMonthlyRecurrentSchedule() As ScheduleRecurrentMonthly
        Dim r As New ScheduleRecurrentMonthly

        ' Only the active mode's fields are filled: day 15 every 2 months gives Day 15 and
        ' RecursEveryPeriod 2, and Week and SelectedDay keep their defaults.
        If rbDay.Checked Then
            r.RecursEveryPeriod = Convert.ToInt32(numericUpDownMonthes1.Value)
            r.Day = Convert.ToInt32(numericUpDownDayOfMonth.Value)
            r.MonthlyFrequencyType = ScheduleMonthlyFrequencyType.Day
        Else
            r.RecursEveryPeriod = Convert.ToInt32(numericUpDownMonthes2.Value)
            r.SelectedDay = CType(cbWeekdays.SelectedValue, ScheduleDayOfWeekEx)
            r.MonthlyFrequencyType = ScheduleMonthlyFrequencyType.WeekDay
            r.Week = CType(cbOrder.SelectedValue, ScheduleWeekOrder)
        End If


        Return r
    End Function

    ''' <summary>
    ''' Enables one mode's inputs and disables the other's, so only the inputs that
    ''' GetMonthlyRecurrentSchedule reads can be edited.
    ''' </summary>
    Private Sub rbDay_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbDay.CheckedChanged
        numericUpDownDayOfMonth.Enabled = rbDay.Checked
        numericUpDownMonthes1.Enabled = rbDay.Checked

        cbWeekdays.Enabled = Not (rbDay.Checked)
        cbOrder.Enabled = Not (rbDay.Checked)
        numericUpDownMonthes2.Enabled = Not (rbDay.Checked)

        OriginalDataChanged()
    End Sub

    Private Sub LoadWeekDays()
        Dim ds As DataSet = DataAccess.GetWeekDay(Nothing)
        If ds IsNot Nothing Then
            cbWeekdays.DataSource = ds.Tables(0)
            cbWeekdays.DisplayMember = "WeekDayName"
            cbWeekdays.ValueMember = "WeekDaySys"
        End If
    End Sub

    Private Sub LoadWeekOrder()
        Dim ds As DataSet = DataAccess.GetWeekOrder(False)
        If Not ds Is Nothing Then
            cbOrder.DataSource = ds.Tables(0)
            cbOrder.DisplayMember = "WeekOrderName"
            cbOrder.ValueMember = "WeekOrderSys"
        End If
    End Sub

    Private Sub dudDayOfMonth_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If (Not Char.IsNumber(e.KeyChar) AndAlso e.KeyChar <> Convert.ToChar(Keys.Back)) Then
            e.Handled = True
        End If
    End Sub

    Private Sub OriginalDataChanged()
        If Not blnLoadingData Then
            blnChanged = True
            RaiseEvent ValueChanged(Me, EventArgs.Empty)
        End If
    End Sub

    Private Sub cbOrder_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbOrder.SelectedIndexChanged, cbWeekdays.SelectedIndexChanged
        OriginalDataChanged()
    End Sub


    Private Sub numericUpDownDayOfMonth_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles numericUpDownDayOfMonth.ValueChanged, numericUpDownMonthes2.ValueChanged, numericUpDownMonthes1.ValueChanged
        OriginalDataChanged()
    End Sub


    Public Sub LoadInitialValues()
        ' Restores the caller's flag afterwards, so a call from LoadMonthlyOccuranceData is still
        ' in loading state when it returns.
        Dim blnWasLoading As Boolean = blnLoadingData
        blnLoadingData = True
        numericUpDownDayOfMonth.Minimum = 1
        numericUpDownDayOfMonth.Maximum = 31
        numericUpDownDayOfMonth.Value = 1

        numericUpDownMonthes1.Minimum = 1
        numericUpDownMonthes1.Maximum = 99
        numericUpDownMonthes1.Value = 1

        numericUpDownMonthes2.Minimum = 1
        numericUpDownMonthes2.Maximum = 99
        numericUpDownMonthes2.Value = 1

        rbDay.Checked = True

        LoadWeekDays()
        LoadWeekOrder()
        ' Makes the first row of each bound list the default choice.
        cbOrder.SelectedIndex = 0
        cbWeekdays.SelectedIndex = 0

        blnLoadingData = blnWasLoading
    End Sub

    Private Sub MonthlyOccuranceUC_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetDefaultFonts(Me)
    End Sub
End Class
