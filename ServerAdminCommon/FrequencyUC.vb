' A user control where the user picks a schedule's recurrence type from a data-bound combo box,
' and the control shows the matching daily, weekly or monthly child control. LoadFrequencyData
' sets the type from the first row of a schedule DataSet, updates which child is visible, and then
' passes the period values to the child for that type. While Load or LoadFrequencyData runs,
' blnLoadingData is True. This keeps the selection and child events raised during loading from
' setting blnChanged or raising ValueChanged.
Imports HelperLibrary.Common
Imports HelperLibrary.ScheduleEngine
Public Class FrequencyUC
    ''' <summary>
    ''' Becomes True on any change made outside loading; nothing in this class sets it back to
    ''' False.
    ''' </summary>
    Public blnChanged As Boolean
    Private blnLoadingData As Boolean
    Public Event ValueChanged As EventHandler

   Public Property FrequencyType() As ScheduleRecurrentType
      Get
         Return cbOccurance.SelectedValue
      End Get
      Set(ByVal value As ScheduleRecurrentType)
         cbOccurance.SelectedValue = CInt(value)
      End Set
   End Property


   Private Sub FrequencyUC_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
      blnLoadingData = True
      Try
         SetDefaultFonts(Me)
         ' Skipped in the designer because filling the combo box calls data access.
         If Not Me.DesignMode Then LoadRecurrentTypes()
      Catch ex As Exception
         AdvMessageBoxExt.Show(ex)
      End Try
      blnLoadingData = False
   End Sub

   Public Sub LoadFrequencyData(ByVal dsScheduleData As DataSet)
      blnLoadingData = True
      ' Reads only row 0 of table 0, so an empty table throws here.
      FrequencyType = dsScheduleData.Tables(0).Rows(0).Item("RecurringTypeSys")
      ' Setting SelectedValue to its current value raises no SelectedIndexChanged, so the handler
      ' is called directly to sync visibility. blnLoadingData keeps this call from counting as a
      ' change.
      cbOccurance_SelectedIndexChanged(Nothing, Nothing)

      LoadFrequencySubData(dsScheduleData)
      blnLoadingData = False
   End Sub

   Public Sub LoadInitialValues()
      monthlyOccuranceUC.LoadInitialValues()
      weeklyOccuranceUC.LoadInitialValues()
   End Sub

   Private Sub LoadRecurrentTypes()
      Dim dsRecurrentTypes As DataSet = DataAccess.GetRecurrentType(False)

      cbOccurance.DisplayMember = "RecurrentTypeName"
      cbOccurance.ValueMember = "RecurrentTypeSys"
      cbOccurance.DataSource = dsRecurrentTypes.Tables(0)
   End Sub

   Private Sub LoadFrequencySubData(ByVal dsScheduleData As DataSet)
      ' Daily passes RecursEveryPeriod to its child. Weekly also casts SelectedDayCode to
      ' ScheduleDayOfWeek. Monthly gets the whole DataSet. Any other type loads nothing.
      If cbOccurance.SelectedValue = ScheduleRecurrentType.Daily Then
         dailyOccuranceUC.DailyOccurance = dsScheduleData.Tables(0).Rows(0).Item("RecursEveryPeriod")
      ElseIf cbOccurance.SelectedValue = ScheduleRecurrentType.Weekly Then
         weeklyOccuranceUC.SetWeeklyOccuranceSubData(dsScheduleData.Tables(0).Rows(0).Item("RecursEveryPeriod"), CType(dsScheduleData.Tables(0).Rows(0).Item("SelectedDayCode"), ScheduleDayOfWeek))
      ElseIf cbOccurance.SelectedValue = ScheduleRecurrentType.Monthly Then
         monthlyOccuranceUC.LoadMonthlyOccuranceData(dsScheduleData)
      End If
   End Sub

    Private Sub cbOccurance_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbOccurance.SelectedIndexChanged
        If Me.DesignMode = False Then
            If cbOccurance.SelectedValue = ScheduleRecurrentType.Daily Then
                Me.dailyOccuranceUC.Visible = True
                Me.weeklyOccuranceUC.Visible = False
                Me.monthlyOccuranceUC.Visible = False
            ElseIf cbOccurance.SelectedValue = ScheduleRecurrentType.Weekly Then
                Me.dailyOccuranceUC.Visible = False
                Me.weeklyOccuranceUC.Visible = True
                Me.monthlyOccuranceUC.Visible = False
            ElseIf cbOccurance.SelectedValue = ScheduleRecurrentType.Monthly Then
                Me.dailyOccuranceUC.Visible = False
                Me.weeklyOccuranceUC.Visible = False
                Me.monthlyOccuranceUC.Visible = True
            Else
                Me.dailyOccuranceUC.Visible = False
                Me.weeklyOccuranceUC.Visible = False
                Me.monthlyOccuranceUC.Visible = True
            End If
        End If

        OriginalDataChanged()
    End Sub

    Private Sub OriginalDataChanged()
        If (Not Me.blnLoadingData) Then
            Me.blnChanged = True
            RaiseEvent ValueChanged(Me, EventArgs.Empty)
        End If
    End Sub

   Private Sub uc_ValueChanged(sender As Object, e As System.EventArgs) Handles weeklyOccuranceUC.ValueChanged, monthlyOccuranceUC.ValueChanged, dailyOccuranceUC.ValueChanged
      ' Forwards the child's event with the child as sender, only for user changes, and marks the
      ' control changed.
      If (Not Me.blnLoadingData) Then
         Me.blnChanged = True
         RaiseEvent ValueChanged(sender, e)
      End If
   End Sub
End Class
