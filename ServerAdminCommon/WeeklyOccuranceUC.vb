' A user control that edits a weekly recurrence: a period from 1 to 100 in numericUpDown and a set
' of weekdays in seven check boxes, packed into ScheduleDayOfWeek flags. Callers load saved values
' through SetWeeklyOccuranceSubData and read them back through GetWeeklyRecurrentScheduleData or
' the two properties. Every box routes its change event through OriginalDataChanged, which marks
' blnChanged and raises ValueChanged only while blnLoadingData is False, so changes made by code
' stay silent.
Imports HelperLibrary

Public Class WeeklyOccuranceUC

    Public blnChanged As Boolean
	Dim blnLoadingData As Boolean

	Public Event ValueChanged As EventHandler

	Public Sub SetWeeklyOccuranceSubData(ByVal weeklyOccuranceVal As Integer, ByVal daysOfWeekVal As ScheduleEngine.ScheduleDayOfWeek)
		blnLoadingData = True
		' The range must be in place first, because NumericUpDown rejects a Value outside Minimum
		' and Maximum.
		Call LoadInitialValues()

		WeeklyOccurance = weeklyOccuranceVal
		DaysOfWeek = daysOfWeekVal

		' The flag is a plain Boolean, not a counter, so each property setter above has already
		' cleared it on exit.
		blnLoadingData = False
	End Sub

	Public Property WeeklyOccurance() As Integer
		Get
			' Parses the displayed text rather than Value, and Integer.Parse throws if that text
			' is not a whole number.
			Return Integer.Parse(numericUpDown.Text)
		End Get
		Set(ByVal value As Integer)
			blnLoadingData = True
			numericUpDown.Value = value
			blnLoadingData = False
		End Set
	End Property

	Public Property DaysOfWeek() As ScheduleEngine.ScheduleDayOfWeek
		Get
			' Starts with no flags, and each ticked box ORs its own flag in. Monday and Friday
			' ticked gives Monday Or Friday, and no ticks returns 0.
			Dim dowTmp As ScheduleEngine.ScheduleDayOfWeek = 0

			If chkMonday.Checked = True Then
				dowTmp = dowTmp Or ScheduleEngine.ScheduleDayOfWeek.Monday
			End If
			If chkTuesday.Checked = True Then
				dowTmp = dowTmp Or ScheduleEngine.ScheduleDayOfWeek.Tuesday
			End If
			If chkWednesday.Checked = True Then
				dowTmp = dowTmp Or ScheduleEngine.ScheduleDayOfWeek.Wednesday
			End If
			If chkThursday.Checked = True Then
				dowTmp = dowTmp Or ScheduleEngine.ScheduleDayOfWeek.Thursday
			End If
			If chkFriday.Checked = True Then
				dowTmp = dowTmp Or ScheduleEngine.ScheduleDayOfWeek.Friday
			End If
			If chkSaturday.Checked = True Then
				dowTmp = dowTmp Or ScheduleEngine.ScheduleDayOfWeek.Saturday
			End If
			If chkSunday.Checked = True Then
				dowTmp = dowTmp Or ScheduleEngine.ScheduleDayOfWeek.Sunday
			End If
			Return dowTmp
		End Get
		Set(ByVal value As ScheduleEngine.ScheduleDayOfWeek)
			blnLoadingData = True

			' Each box is ticked only when its flag bit is set in value. For example, Monday Or
			' Wednesday ticks those two boxes and clears the other five.
			chkMonday.Checked = (value And ScheduleEngine.ScheduleDayOfWeek.Monday) = ScheduleEngine.ScheduleDayOfWeek.Monday
			chkTuesday.Checked = (value And ScheduleEngine.ScheduleDayOfWeek.Tuesday) = ScheduleEngine.ScheduleDayOfWeek.Tuesday
			chkWednesday.Checked = (value And ScheduleEngine.ScheduleDayOfWeek.Wednesday) = ScheduleEngine.ScheduleDayOfWeek.Wednesday
			chkThursday.Checked = (value And ScheduleEngine.ScheduleDayOfWeek.Thursday) = ScheduleEngine.ScheduleDayOfWeek.Thursday
			chkFriday.Checked = (value And ScheduleEngine.ScheduleDayOfWeek.Friday) = ScheduleEngine.ScheduleDayOfWeek.Friday
			chkSaturday.Checked = (value And ScheduleEngine.ScheduleDayOfWeek.Saturday) = ScheduleEngine.ScheduleDayOfWeek.Saturday
			chkSunday.Checked = (value And ScheduleEngine.ScheduleDayOfWeek.Sunday) = ScheduleEngine.ScheduleDayOfWeek.Sunday

			blnLoadingData = False
		End Set
	End Property

	Public Sub LoadInitialValues()
        numericUpDown.Minimum = 1   ' Min recurrent period
        numericUpDown.Maximum = 100 ' Max recurrent period
        numericUpDown.Value = 1     ' Default recurrent period
	End Sub

	Private Sub WeeklyOccuranceUC_Load(sender As Object, e As EventArgs) Handles Me.Load
		blnLoadingData = True

        Try

            Call CommonData.SetDefaultFonts(Me)

            ' Only today's box is ticked here and no others are cleared. Because Load runs on
            ' first show, days loaded before then gain today's tick as well.
            Select Case System.DateTime.Now.DayOfWeek
                Case DayOfWeek.Friday
                    chkFriday.Checked = True
                Case DayOfWeek.Monday
                    chkMonday.Checked = True
                Case DayOfWeek.Saturday
                    chkSaturday.Checked = True
                Case DayOfWeek.Sunday
                    chkSunday.Checked = True
                Case DayOfWeek.Thursday
                    chkThursday.Checked = True
                Case DayOfWeek.Tuesday
                    chkTuesday.Checked = True
                Case DayOfWeek.Wednesday
                    chkWednesday.Checked = True
            End Select

        Catch ex As Exception
            Call AdvMessageBoxExt.Show(ex)
        End Try

		blnLoadingData = False
	End Sub

	Public Function GetWeeklyRecurrentScheduleData() As ScheduleEngine.ScheduleRecurrentWeekly
		Dim objScheduleRecurrentWeekly As New ScheduleEngine.ScheduleRecurrentWeekly
        ' Value is read here, while the WeeklyOccurance getter parses Text.
        objScheduleRecurrentWeekly.RecursEveryPeriod = Convert.ToInt32(numericUpDown.Value)
		objScheduleRecurrentWeekly.SelectedDay = DaysOfWeek

		Return objScheduleRecurrentWeekly
	End Function

	''' <summary>
	''' All eight controls share this gate, so blnLoadingData suppresses every change event at once.
	''' </summary>
	Private Sub OriginalDataChanged()
		If Not blnLoadingData Then
			blnChanged = True
			RaiseEvent ValueChanged(Me, EventArgs.Empty)
		End If
	End Sub

	Private Sub chkMonday_CheckedChanged(sender As Object, e As EventArgs) _
	Handles chkFriday.CheckedChanged, chkMonday.CheckedChanged, chkSaturday.CheckedChanged, chkSunday.CheckedChanged, chkThursday.CheckedChanged, chkTuesday.CheckedChanged, chkWednesday.CheckedChanged
		Call OriginalDataChanged()
	End Sub

	Private Sub numericUpDown_ValueChanged(sender As Object, e As System.EventArgs) Handles numericUpDown.ValueChanged
		Call OriginalDataChanged()
	End Sub
End Class
