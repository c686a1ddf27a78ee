' A status strip that any thread can update, with message, service, status and progress areas.
' Each public setter returns silently if the control is disposed or has no handle yet. Called off
' the UI thread, a setter re-posts itself through BeginInvoke and returns at once, so the update
' runs later on the UI thread. Message text clears itself, because each change restarts the timer.
' Exceptions are caught and handed to ex.Show rather than propagated.
Imports DACommon, GlobalLibrary, HelperLibrary
Public Class StatusStripServerUC
    Public Sub SetMessage(ByVal msg As String)
        Try
            ' Before the handle exists, BeginInvoke would throw and InvokeRequired cannot tell the
            ' owning thread, so calls made that early are dropped, not queued.
            If Me.IsDisposed OrElse Not Me.IsHandleCreated Then Return

            If Me.InvokeRequired Then
                ' BeginInvoke does not wait, so the caller carries on before the text is set; the
                ' same value comes back through this method on the UI thread.
                Me.BeginInvoke(New OneParamSub(AddressOf SetMessage), msg)
            Else
                If msg Is Nothing Then msg = String.Empty
                tsslMessage.Text = msg
            End If
        Catch ex As Exception
            ex.Show()
        End Try
    End Sub
    Public Sub SetService(ByVal str As String)
        Try
            If Me.IsDisposed OrElse Not Me.IsHandleCreated Then Return

            If Me.InvokeRequired Then
                Me.BeginInvoke(New OneParamSub(AddressOf SetService), str)
            Else
                If str Is Nothing Then str = String.Empty
                tsslService.Text = str
            End If
        Catch ex As Exception
            ex.Show()
        End Try
    End Sub
    Public Sub SetProgress(ByVal value As Integer, Optional ByVal max As Integer = -1)
        Try
            If Me.IsDisposed OrElse Not Me.IsHandleCreated Then Return

            If Me.InvokeRequired Then
                Me.BeginInvoke(New TwoParamsSub(AddressOf SetProgress), value, max)
            Else
                ' Maximum is set before Value, so a value that is valid only under the new maximum
                ' is accepted; -1 leaves Maximum unchanged. A value outside Minimum to Maximum
                ' makes the bar throw, which lands in the catch below.
                If max <> -1 Then tsProgress.Maximum = max
                tsProgress.Value = value
                ' Computed in floating point: 50 of 200 gives 5000.0 / 200 = 25%. Halves round to
                ' even, so 25 of 200 (12.5) shows 12%. A Maximum of 0 yields a non-finite value
                ' that Convert.ToInt32 rejects.
                tsslPercentage.Text = String.Format("{0}%", Convert.ToInt32((tsProgress.Value * 100.0) / tsProgress.Maximum))
                ' The bar stays visible only while progress is under way. Reaching Maximum (200 of
                ' 200) hides it and blanks the percentage.
                If tsProgress.Value >= tsProgress.Minimum AndAlso tsProgress.Value < tsProgress.Maximum Then
                    ShowProgress(True)
                Else
                    tsslPercentage.Text = String.Empty
                    ShowProgress(False)
                End If
            End If
        Catch ex As Exception
            ex.Show()
        End Try
    End Sub
    Public Sub SetStatus(ByVal str As String)
        Try
            If Me.IsDisposed OrElse Not Me.IsHandleCreated Then Return

            If Me.InvokeRequired Then
                Me.BeginInvoke(New OneParamSub(AddressOf SetStatus), str)
            Else
                If str Is Nothing Then str = String.Empty
                tsslStatus.Text = str
            End If
        Catch ex As Exception
            ex.Show()
        End Try
    End Sub

    Public Sub ShowService(ByVal visible As Boolean)
        Try
            If Me.IsDisposed OrElse Not Me.IsHandleCreated Then Return

            If Me.InvokeRequired Then
                Me.BeginInvoke(New OneParamSub(AddressOf ShowService), visible)
            Else
                tsslServiceLabel.Visible = visible
                tsslService.Visible = visible
            End If
        Catch ex As Exception
            ex.Show()
        End Try
    End Sub
    Public Sub ShowProgress(ByVal visible As Boolean)
        Try
            If Me.IsDisposed OrElse Not Me.IsHandleCreated Then Return

            If Me.InvokeRequired Then
                Me.BeginInvoke(New OneParamSub(AddressOf ShowProgress), visible)
            Else
                tsslPercentage.Visible = visible
                tsProgress.Visible = visible
            End If
        Catch ex As Exception
            ex.Show()
        End Try
    End Sub
    Public Sub ShowStatus(ByVal visible As Boolean)
        Try
            If Me.IsDisposed OrElse Not Me.IsHandleCreated Then Return

            If Me.InvokeRequired Then
                Me.BeginInvoke(New OneParamSub(AddressOf ShowStatus), visible)
            Else
                tsslStatusLabel.Visible = visible
                tsslStatus.Visible = visible
            End If
        Catch ex As Exception
            ex.Show()
        End Try
    End Sub

    ''' <summary>
    ''' Fires on every text change, including the blanking done by the Tick handler, so each new
    ''' message gets a full interval before it is cleared.
    ''' </summary>
    Private Sub tsslMessage_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsslMessage.TextChanged
        Try
            'reset the remaining time so the label is cleared after a set period of time
            tmrClearMessage.Remaining = tmrClearMessage.Interval
        Catch ex As Exception
            ex.Show()
        End Try
    End Sub

    Private Sub tmrClearMessage_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrClearMessage.Tick
        Try
            'blank out the message label
            tsslMessage.Text = String.Empty

        Catch ex As Exception
            ex.Show()
        End Try
    End Sub

#Region "User Control"

    Private Sub StatusStripServerUC_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        CommonData.SetDefaultFonts(Me)
    End Sub

#End Region

End Class
