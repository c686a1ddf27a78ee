' Lets the user create or edit one schedule and save it through CommonData.DataAccess. Loading
' runs in a fixed order: schedule types fill the combo box, the sub-controls are reset, and then,
' when scheduleSys is positive, the stored row is copied into the controls. Each sub-control keeps
' its own blnChanged flag next to the form's flag, and Save and FormClosing read all of them
' together. Every value change rebuilds the summary text through ScheduleBase.GenerateSummary, and
' that text is saved as the Description.
Imports HelperLibrary.ScheduleEngine
Imports HelperLibrary

Public Class DefineScheduleForm
    Implements IHandleService

    ''' <summary>
    ''' Key of the schedule being edited. The caller sets it before the form loads; any value of
    ''' zero or less opens the form in Add mode, and the key is then left out of the saved
    ''' parameters.
    ''' </summary>
    Public scheduleSys As Integer = -1

    ''' <summary>
    ''' Covers only the name and type fields on this form; each sub-control tracks its own edits in
    ''' its own blnChanged field.
    ''' </summary>
    Private blnChanged As Boolean
    ''' <summary>
    ''' True while Load runs, so events raised by filling the controls neither mark the form as
    ''' changed nor enable OK.
    ''' </summary>
    Private blnLoadingData As Boolean
    ''' <summary>
    ''' Read from the stored row. It locks the name box, asks for confirmation before saving, and is
    ''' written back unchanged.
    ''' </summary>
    Private isBuiltIn As Boolean = False

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub DefineScheduleForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Stops data access from running inside the designer.
        If DesignMode Then Exit Sub
        blnLoadingData = True
        Try
            CommonData.SetDefaultFonts(Me)
            Icon = My.Resources.ClockSchedule
            isBuiltIn = False

            ' Must come before LoadScheduleMainData, because setting cbScheduleType.SelectedValue
            ' only takes effect once the combo has its DataSource.
            LoadSchedulesTypes()

            LoadScheduleMainData()

            ' Builds the summary for the loaded values; blnLoadingData is still True here, so OK
            ' stays disabled.
            uc_ValueChanged(Me, EventArgs.Empty)

            ' Listing the tasks that use this schedule needs a stored key, so the button is
            ' disabled for a new schedule.
            btnTasksinSchedule.Enabled = scheduleSys > 0
            btnOk.Enabled = False
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex, "Error", AdvMessageBoxIcon.Error)
        End Try
        blnLoadingData = False
    End Sub

    ''' <summary>
    ''' Resets the sub-controls first and then, only in Edit mode, overwrites them with the first
    ''' row returned for scheduleSys.
    ''' </summary>
    Public Sub LoadScheduleMainData()
        LoadInitialValues()
        If scheduleSys > 0 Then
            Text = "Edit Schedule"
            Dim ds As DataSet
            Dim filters As New ArrayList(Of Item)
            filters.Add(New Item("ScheduleSys", scheduleSys))
            ' The filter list holds a single ScheduleSys item, and only Rows(0) of the first table
            ' is read afterwards.
            ds = CommonData.DataAccess.GetSchedule(filters, True)

            If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
                txtScheduleName.Text = ds.Tables(0).Rows(0)("ScheduleName")
                isBuiltIn = Convert.ToBoolean(ds.Tables(0).Rows(0)("IsBuiltIn"))

                ' Built-in schedules keep their name; the other fields stay editable.
                txtScheduleName.Enabled = Not isBuiltIn

                cbScheduleType.SelectedValue = ds.Tables(0).Rows(0)("ScheduleTypeSys")
                ' Called directly so the right sub-controls are enabled for the loaded type before
                ' their data is filled in.
                EnableDisableSubControls()

                If cbScheduleType.SelectedValue = ScheduleType.OneTime Then
                    LoadOneTimeOccurranceData(ds)
                ElseIf cbScheduleType.SelectedValue = ScheduleType.Recurring Then
                    LoadRecurrentOccurranceData(ds)
                End If

                ' Duration data is loaded for every type, but it is only used when the type is
                ' Recurring.
                durationUC.LoadData(ds)
            End If
        Else
            Text = "Add Schedule"
            txtScheduleName.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Puts each sub-control back to its defaults, so an Add form starts clean and an Edit form
    ''' only shows values from the stored row.
    ''' </summary>
    Private Sub LoadInitialValues()
        dailyFrequencyUC.LoadInitialValues()
        frequencyUC.LoadInitialValues()
        durationUC.LoadInitialValues()
    End Sub

    ''' <summary>
    ''' Binds the combo to the type table; the selected value is the ScheduleTypeSys key, and other
    ''' methods compare it with the ScheduleType enum.
    ''' </summary>
    Public Sub LoadSchedulesTypes()
        Dim ds As DataSet = CommonData.DataAccess.GetScheduleType(False)

        cbScheduleType.DisplayMember = "ScheduleTypeName"
        cbScheduleType.ValueMember = "ScheduleTypeSys"
        cbScheduleType.DataSource = ds.Tables(0)
    End Sub

    ''' <summary>
    ''' Enables only the controls that the selected type uses. Continuous uses none of them, and a
    ''' value matching no branch leaves every control as it was.
    ''' </summary>
    Public Sub EnableDisableSubControls()
        If cbScheduleType.SelectedValue = ScheduleType.OneTime Then
            oneTimeOccuranceUC.Enabled = True
            frequencyUC.Enabled = False
            dailyFrequencyUC.Enabled = False
            durationUC.Enabled = False
        ElseIf cbScheduleType.SelectedValue = ScheduleType.Continuous Then
            oneTimeOccuranceUC.Enabled = False
            frequencyUC.Enabled = False
            dailyFrequencyUC.Enabled = False
            durationUC.Enabled = False
        ElseIf cbScheduleType.SelectedValue = ScheduleType.Recurring Then
            oneTimeOccuranceUC.Enabled = False
            frequencyUC.Enabled = True
            dailyFrequencyUC.Enabled = True
            durationUC.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Takes the one-time launch moment from the first row of the schedule table.
    ''' </summary>
    Public Sub LoadOneTimeOccurranceData(ByVal dsData As DataSet)
        oneTimeOccuranceUC.OccuranceDateTime = dsData.Tables(0).Rows(0)("RunOnceLaunchDateTime")
    End Sub

    ''' <summary>
    ''' Fills the daily-frequency control and the frequency control, which holds the daily, weekly
    ''' and monthly sub-controls, from the same data set.
    ''' </summary>
    Public Sub LoadRecurrentOccurranceData(ByVal dsData As DataSet)
        dailyFrequencyUC.LoadDailyFrequencyData(dsData)
        frequencyUC.LoadFrequencyData(dsData)
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Try
            ' Moving focus onto the button and processing pending messages lets the control being
            ' edited commit its value before the flags and values below are read.
            btnOk.Focus()
            Application.DoEvents()

            ' When no flag is set, the form closes with OK and nothing is saved.
            If blnChanged = False AndAlso dailyFrequencyUC.blnChanged = False _
                AndAlso frequencyUC.blnChanged = False AndAlso frequencyUC.dailyOccuranceUC.blnChanged = False _
                AndAlso frequencyUC.weeklyOccuranceUC.blnChanged = False AndAlso frequencyUC.monthlyOccuranceUC.blnChanged = False _
                AndAlso durationUC.blnChanged = False AndAlso oneTimeOccuranceUC.blnChanged = False Then
                DialogResult = DialogResult.OK
                Exit Sub
            End If

            Try
                If isBuiltIn Then
                    ' Answering No leaves the dialog open with the edits kept.
                    If MessageBox.Show("Are you sure you want to change this system schedule?", "Save", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.No Then
                        Exit Sub
                    End If
                End If

                'validate
                If txtScheduleName.Text.Trim = String.Empty Then
                    AdvMessageBoxExt.Show("Schedule name is required.", "Error", AdvMessageBoxIcon.Error)
                    Exit Sub
                End If

                ' If this throws, for example a ScheduleException from validation, the catch below
                ' shows the message, DialogResult is never set, and the dialog stays open for
                ' correction.
                InsertUpdateSchedule()
                ' Clearing every flag after a successful save stops FormClosing from asking about
                ' losing changes.
                blnChanged = False
                dailyFrequencyUC.blnChanged = False
                frequencyUC.blnChanged = False
                frequencyUC.dailyOccuranceUC.blnChanged = False
                frequencyUC.weeklyOccuranceUC.blnChanged = False
                frequencyUC.monthlyOccuranceUC.blnChanged = False
                durationUC.blnChanged = False
                oneTimeOccuranceUC.blnChanged = False
                ' Setting DialogResult on a modal form closes it once this handler returns.
                DialogResult = DialogResult.OK

                'refresh service
                Try
                    If CommonData.ServiceInfo IsNot Nothing Then
                        CommonData.ServiceInfo.RefreshSchedulesWithActions()
                    End If
                Catch ex As Exception
                    AdvMessageBoxExt.Show(ex)
                End Try
            Catch ex As Exception
                AdvMessageBoxExt.Show(ex, "Error", AdvMessageBoxIcon.Error)
            End Try
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one name/value list and passes it to a single data-access call. The common fields are
    ''' always sent, and further items depend on the type: RunOnceLaunchDateTime for OneTime, the
    ''' recurrence fields for Recurring, and nothing extra for Continuous.
    ''' </summary>
    Private Sub InsertUpdateSchedule()
        Dim paramList As New ArrayList(Of Item)

        ' Leaving out ScheduleSys is the only difference between the list for a new schedule and
        ' the list for an existing one.
        If scheduleSys > 0 Then paramList.Add(New Item("ScheduleSys", scheduleSys))
        paramList.Add(New Item("ScheduleName", txtScheduleName.Text.Trim()))
        paramList.Add(New Item("ScheduleTypeSys", cbScheduleType.SelectedValue))
        paramList.Add(New Item("IsBuiltIn", isBuiltIn))

        If cbScheduleType.SelectedValue = ScheduleType.OneTime Then
            paramList.Add(New Item("RunOnceLaunchDateTime", oneTimeOccuranceUC.OccuranceDateTime))
        ElseIf cbScheduleType.SelectedValue = ScheduleType.Recurring Then
            Dim dailyData As ScheduleRecurrentDaily
            Dim durationData As ScheduleRecurrentDaily
            Dim weeklyData As ScheduleRecurrentWeekly
            Dim monthlyData As ScheduleRecurrentMonthly

            ' The frequency type is sent as its integer value, and the items that follow depend on
            ' it.
            paramList.Add(New Item("RecurringTypeSys", CInt(frequencyUC.FrequencyType)))

            If frequencyUC.FrequencyType = ScheduleRecurrentType.Daily Then
                paramList.Add(New Item("RecursEveryPeriod", frequencyUC.dailyOccuranceUC.DailyOccurance))
            ElseIf frequencyUC.FrequencyType = ScheduleRecurrentType.Weekly Then
                weeklyData = frequencyUC.weeklyOccuranceUC.GetWeeklyRecurrentScheduleData()
                ' A weekly schedule needs at least one day selected; otherwise the save stops here
                ' before any data is written.
                If weeklyData.SelectedDay = ScheduleDayOfWeek.None Then
                    Throw New ScheduleException("You must at least select one day of week.")
                End If
                paramList.Add(New Item("RecursEveryPeriod", weeklyData.RecursEveryPeriod))
                paramList.Add(New Item("SelectedDayCode", CInt(weeklyData.SelectedDay)))
            ElseIf frequencyUC.FrequencyType = ScheduleRecurrentType.Monthly Then
                monthlyData = frequencyUC.monthlyOccuranceUC.GetMonthlyRecurrentSchedule()
                paramList.Add(New Item("RecursEveryPeriod", monthlyData.RecursEveryPeriod))
                paramList.Add(New Item("MonthlyFrequencyTypeSys", CInt(monthlyData.MonthlyFrequencyType)))
                ' A day-of-month schedule sends only the day number; any other monthly kind sends
                ' a day code plus a week order.
                If monthlyData.MonthlyFrequencyType = ScheduleMonthlyFrequencyType.DayofMonth Then
                    paramList.Add(New Item("MonthlyDay", monthlyData.Day))
                Else
                    paramList.Add(New Item("SelectedDayCode", CInt(monthlyData.SelectedDay)))
                    paramList.Add(New Item("MonthlyWeekOrderSys", CInt(monthlyData.Week)))
                End If
            End If

            'Save daily frequency
            dailyData = dailyFrequencyUC.GetDailyFreqData()

            ' Once is stored as type 1 and any other kind as type 2. Each time of day must have a
            ' value, because .Value is read from it.
            If dailyData.DailyFrequencyType = ScheduleDailyFrequencyType.Once Then
                paramList.Add(New Item("DailyFrequencyTypeSys", Convert.ToInt32(1)))

                ' Puts the time onto today's date: a 14:30:00 setting saved today is stored as
                ' today at 14:30:00. Only the time part carries the setting.
                Dim occursOnceAtDateTime As DateTime = New Date(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, dailyData.DailyOccursOnceTime.Value.Hours, dailyData.DailyOccursOnceTime.Value.Minutes, dailyData.DailyOccursOnceTime.Value.Seconds)
                paramList.Add(New Item("DailyOccursOnceTime", occursOnceAtDateTime))
            Else
                paramList.Add(New Item("DailyFrequencyTypeSys", Convert.ToInt32(2)))

                ' The start and end of the daily window are put onto today's date in the same way
                ' as the single time.
                Dim occursStartTime As DateTime = New Date(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, dailyData.DailyStartTime.Value.Hours, dailyData.DailyStartTime.Value.Minutes, dailyData.DailyStartTime.Value.Seconds)
                paramList.Add(New Item("DailyStartTime", occursStartTime))

                Dim occursEndTime As DateTime = New Date(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, dailyData.DailyEndTime.Value.Hours, dailyData.DailyEndTime.Value.Minutes, dailyData.DailyEndTime.Value.Seconds)
                paramList.Add(New Item("DailyEndTime", occursEndTime))

                paramList.Add(New Item("DailyOccursEvery", dailyData.DailyOccursEvery))
            End If


            durationData = durationUC.GetDurationData()

            paramList.Add(New Item("DurationStartDate", durationData.DurationStartDate))
            ' An end date is optional. When one is given and it is earlier than the start date,
            ' the save stops before anything is written; equal dates are allowed.
            If durationData.DurationEndDate IsNot Nothing AndAlso durationData.DurationEndDate < durationData.DurationStartDate Then
                Throw New ScheduleException("Schedule end date cannot be less than it's start date.")
            End If
            If durationData.DurationEndDate IsNot Nothing Then
                paramList.Add(New Item("DurationEndDate", durationData.DurationEndDate))
            End If
        End If

        ' The summary text shown to the user is saved as the description for every schedule type.
        paramList.Add(New Item("Description", tbSummary.Text))
        CommonData.DataAccess.InsertUpdateSchedule(paramList)
    End Sub

    ''' <summary>
    ''' Shared handler for all four sub-controls, and also called directly from Load and
    ''' OriginalDataChanged. It enables OK outside loading and regenerates the summary from the
    ''' current values of the selected type.
    ''' </summary>
    Private Sub uc_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles durationUC.ValueChanged, dailyFrequencyUC.ValueChanged, frequencyUC.ValueChanged, oneTimeOccuranceUC.ValueChanged
        Try
            If blnLoadingData = False Then
                btnOk.Enabled = True
            End If

            ' SelectedValue is an Object, and it is compared with the enum by late binding; CType
            ' converts it for the GenerateSummary overloads.
            If cbScheduleType.SelectedValue = ScheduleType.OneTime Then
                tbSummary.Text = ScheduleBase.GenerateSummary(CType(cbScheduleType.SelectedValue, ScheduleType), oneTimeOccuranceUC.OccuranceDateTime)
            ElseIf cbScheduleType.SelectedValue = ScheduleType.Continuous Then
                tbSummary.Text = ScheduleBase.GenerateSummary(CType(cbScheduleType.SelectedValue, ScheduleType))
            ElseIf cbScheduleType.SelectedValue = ScheduleType.Recurring Then
                Dim dailyData As ScheduleRecurrentDaily
                Dim durationData As ScheduleRecurrentDaily

                ' Both data objects are read for every recurring kind, because each summary
                ' overload takes the duration and daily-frequency values.
                dailyData = dailyFrequencyUC.GetDailyFreqData()
                durationData = durationUC.GetDurationData()

                If frequencyUC.FrequencyType = ScheduleRecurrentType.Daily Then
                    tbSummary.Text = ScheduleBase.GenerateSummary(CType(cbScheduleType.SelectedValue, ScheduleType),
                                                              frequencyUC.FrequencyType,
                                                              durationData.DurationStartDate, durationData.DurationEndDate,
                                                              dailyData.DailyOccursEvery, dailyData.DailyFrequencyType,
                                                              dailyData.DailyOccursOnceTime, dailyData.DailyStartTime, dailyData.DailyEndTime,
                                                              frequencyUC.dailyOccuranceUC.DailyOccurance)
                ElseIf frequencyUC.FrequencyType = ScheduleRecurrentType.Weekly Then
                    Dim occuranceData As ScheduleRecurrentWeekly = frequencyUC.weeklyOccuranceUC.GetWeeklyRecurrentScheduleData()
                    tbSummary.Text = ScheduleBase.GenerateSummary(CType(cbScheduleType.SelectedValue, ScheduleType),
                                                              frequencyUC.FrequencyType,
                                                              durationData.DurationStartDate, durationData.DurationEndDate,
                                                              dailyData.DailyOccursEvery, dailyData.DailyFrequencyType,
                                                              dailyData.DailyOccursOnceTime, dailyData.DailyStartTime, dailyData.DailyEndTime,
                                                              occuranceData.RecursEveryPeriod, occuranceData.SelectedDay)
                ElseIf frequencyUC.FrequencyType = ScheduleRecurrentType.Monthly Then
                    Dim monthlyData As ScheduleRecurrentMonthly = frequencyUC.monthlyOccuranceUC.GetMonthlyRecurrentSchedule()
                    tbSummary.Text = ScheduleBase.GenerateSummary(CType(cbScheduleType.SelectedValue, ScheduleType),
                                                              frequencyUC.FrequencyType,
                                                              durationData.DurationStartDate, durationData.DurationEndDate,
                                                              dailyData.DailyOccursEvery, dailyData.DailyFrequencyType,
                                                              dailyData.DailyOccursOnceTime, dailyData.DailyStartTime, dailyData.DailyEndTime,
                                                              monthlyData.RecursEveryPeriod, monthlyData.SelectedDay, monthlyData.MonthlyFrequencyType,
                                                              monthlyData.Week, monthlyData.Day)
                End If
            Else
                ' When the selection matches none of the three types, for example when nothing is
                ' selected, the summary is emptied.
                tbSummary.Clear()
            End If
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        DialogResult = DialogResult.Cancel
    End Sub

    Private Sub txtScheduleName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtScheduleName.TextChanged
        OriginalDataChanged()
    End Sub

    ''' <summary>
    ''' The type change is applied to the controls before OriginalDataChanged rebuilds the summary
    ''' for it.
    ''' </summary>
    Private Sub cbScheduleType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbScheduleType.SelectedIndexChanged
        Try
            EnableDisableSubControls()
            OriginalDataChanged()
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Ignored during loading. Otherwise it marks the form's own flag and reuses uc_ValueChanged to
    ''' enable OK and refresh the summary.
    ''' </summary>
    Private Sub OriginalDataChanged()
        If Me.blnLoadingData = False Then
            Me.blnChanged = True
            uc_ValueChanged(Me, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Asks for confirmation only when some flag is still set. That happens after Cancel, the
    ''' window close box, or an OK that failed to save; a successful save has already cleared the
    ''' flags.
    ''' </summary>
    Private Sub DefineScheduleForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim bCheck As Boolean = False
        Dim cancel As Boolean

        ' The empty first branch leaves bCheck False when nothing changed; any flag that is set
        ' selects the Else branch.
        If Me.blnChanged = False AndAlso Me.frequencyUC.blnChanged = False _
            AndAlso Me.frequencyUC.dailyOccuranceUC.blnChanged = False _
            AndAlso Me.frequencyUC.weeklyOccuranceUC.blnChanged = False _
            AndAlso Me.frequencyUC.monthlyOccuranceUC.blnChanged = False _
            AndAlso Me.durationUC.blnChanged = False _
            AndAlso Me.dailyFrequencyUC.blnChanged = False _
            AndAlso Me.oneTimeOccuranceUC.blnChanged = False Then
        Else
            bCheck = True
        End If

        ' Starting from e.Cancel keeps a cancellation already requested by the time this handler
        ' runs.
        cancel = e.Cancel

        If bCheck Then
            ' No is the default button, so pressing Enter keeps the form open. Answering No
            ' cancels the close.
            If MessageBox.Show("Are you sure you want to lose your changes?", "Confirm Cancel", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                cancel = True
            Else
                ' Clears only the form's own flag; the close then goes ahead.
                Me.blnChanged = False
            End If
        End If

        e.Cancel = cancel
    End Sub

#Region "IHandleService"
    ''' <summary>
    ''' The form takes no action on any of the three service notifications.
    ''' </summary>
    Public Sub ServiceStarted() Implements IHandleService.ServiceStarted

    End Sub

    Public Sub ServiceStopped() Implements IHandleService.ServiceStopped

    End Sub

    Public Sub ServiceStatusChanged(ByVal state As String) Implements IHandleService.ServiceStatusChanged

    End Sub
#End Region

    ''' <summary>
    ''' Opens the list of tasks that refer to this stored schedule, passing the key and the current
    ''' name. The Using block disposes the dialog after it closes.
    ''' </summary>
    Private Sub btnTasksinSchedule_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTasksinSchedule.Click
        Try
            ' Also guards against a click when no key exists, even though Load disables the button
            ' in that case.
            If scheduleSys <= 0 Then Return

            Using frmTasks As New TasksReferencingScheduleForm

                frmTasks.ScheduleSys = scheduleSys
                frmTasks.ScheduleName = txtScheduleName.Text
                frmTasks.ShowDialog()
            End Using
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        Try
            ' Opens the help topic anchored at the add/edit schedule section.
            CommonData.CustomActions.OpenHelp("schedules.htm#addeditschedule")
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Exposes the generated summary so a caller can still read it after the dialog closes.
    ''' </summary>
    Public ReadOnly Property ScheduleDescription() As String
        Get
            Return tbSummary.Text
        End Get
    End Property
End Class
