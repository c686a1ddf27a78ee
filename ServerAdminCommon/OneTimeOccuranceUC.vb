''' <summary>
''' A user control that edits one date and time split across two pickers: dtpDate supplies the day
''' and dtpTime supplies the hour, minute and second. Both pickers share one change handler, which
''' sets blnChanged and raises ValueChanged only when blnLoadingData is False. The property setter
''' and the Load handler set that flag around their own writes, so only user edits count as changes.
''' </summary>
Public Class OneTimeOccuranceUC

    Public blnChanged As Boolean
	Dim blnLoadingData As Boolean

    Public Event ValueChanged As EventHandler

    Public Property OccuranceDateTime() As Date
        Get

            Dim objDate = dtpDate.Value
            Dim objTime = dtpTime.Value

            ' Sub-second parts of the time picker are dropped.
            Dim dtNewDateTime = New Date(objDate.Year, objDate.Month, objDate.Day, objTime.Hour, objTime.Minute, objTime.Second)

            Return dtNewDateTime
        End Get
        Set(ByVal value As Date)
            blnLoadingData = True
            dtpDate.Value = value
            dtpTime.Value = value
            blnLoadingData = False
        End Set
    End Property

    Private Sub dtpDate_ValueChanged(sender As Object, e As EventArgs) Handles dtpDate.ValueChanged, dtpTime.ValueChanged
        If Not blnLoadingData Then
            blnChanged = True
			RaiseEvent ValueChanged(Me, EventArgs.Empty)
        End If
    End Sub

    Private Sub OneTimeOccuranceUC_Load(sender As Object, e As EventArgs) Handles Me.Load
		blnLoadingData = True

        Try
            Call CommonData.SetDefaultFonts(Me)

            ' Load runs when the control is first shown, so a value set through OccuranceDateTime
            ' before then is replaced by this one-hour-ahead default.
            Dim dtDefault = System.DateTime.Now.AddHours(1)
            dtpDate.Value = dtDefault   ' Default date
            dtpTime.Value = dtDefault   ' Default time
        Catch ex As Exception
            Call AdvMessageBoxExt.Show(ex)
        End Try

		blnLoadingData = False
	End Sub
End Class
