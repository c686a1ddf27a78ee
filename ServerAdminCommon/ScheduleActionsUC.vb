' A user control with an actions drop-down that opens the schedule definition dialog, either to
' add a schedule or to edit the one given by ScheduleSys. It raises SchedulesAddedOrChanged only
' when the dialog closes with OK. Each handler logs its exceptions instead of letting them
' propagate.
Imports Microsoft.VisualBasic
Imports System
Imports DACommon
Imports HelperLibrary

Public Class ScheduleActionsUC
    ''' <summary>
    ''' A null, zero or negative value counts as no selected schedule, which hides the Edit item.
    ''' </summary>
    Public Property ScheduleSys As Integer?

    ''' <summary>
    ''' Report changes made to the currently selected schedule or added one.
    ''' </summary>
    Public Event SchedulesAddedOrChanged As EventHandler


    Private Sub ButtonActions_Click(sender As Object, e As EventArgs) Handles ButtonActions.Click
        Try
            ' The menu opens just below the button, aligned to its left edge.
            ContextMenuStripActions.Show(ButtonActions, New Drawing.Point(0, ButtonActions.Height))
            'If we are updating a schedule then enable the edit
            ToolStripMenuItemEdit.Visible = (ScheduleSys.HasValue AndAlso ScheduleSys.Value > 0)

        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    Private Sub ToolStripMenuItemEdit_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemEdit.Click
        Try

            Dim dlg As New DefineScheduleForm()
            Try
                ' Edit is only visible when ScheduleSys holds a positive value, so the conversion
                ' normally has a value to read.
                dlg.scheduleSys = CInt(ScheduleSys)
                If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    RaiseEvent SchedulesAddedOrChanged(Me, EventArgs.Empty)
                End If
            Finally
                dlg?.Dispose()
            End Try
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    Private Sub ToolStripMenuItemAdd_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemAdd.Click
        Try

            ' Unlike Edit, no schedule key is passed to the dialog here.
            Using dlg = New DefineScheduleForm()
                If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    RaiseEvent SchedulesAddedOrChanged(Me, EventArgs.Empty)
                End If
            End Using
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub
End Class
