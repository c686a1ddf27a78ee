' Lists the tasks (schedule actions) that reference one schedule in a list view. The caller sets
' ScheduleSys and ScheduleName before the form loads. Load then shows the name, subscribes to the
' shared DBSettingsChanged event and fills the list through RefreshData. Each settings change
' refills the list, and the subscription is removed when the form is disposed.
Imports DACommon
Imports HelperLibrary

Public Class TasksReferencingScheduleForm

    ''' <summary>
    ''' Key used to filter the query. It is read on every refresh, so it must be set before Load.
    ''' </summary>
    Public ScheduleSys As Integer
    Public ScheduleName As String = String.Empty

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Try
            Me.Close()
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    Private Sub TasksReferencingScheduleForm_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Try
            ' Detaching here stops the shared settings object from calling into this form after
            ' disposal. Errors are only logged because the form is already going away.
            RemoveHandler CommonData.DataAccess.Settings.DBSettingsChanged, AddressOf DBSettingsChanged
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Also handles Me.Load, so on load the list is filled by this method as well as by the Load
    ''' handler. Failures here are logged rather than shown.
    ''' </summary>
    Private Sub DBSettingsChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Try
            RefreshData()
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    Private Sub TasksReferencingScheduleForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            CommonData.SetDefaultFonts(Me)
            Me.Icon = My.Resources.ClockSchedule
            Me.tbSchedule.Text = ScheduleName

            AddHandler CommonData.DataAccess.Settings.DBSettingsChanged, AddressOf DBSettingsChanged

            RefreshData()
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    Private Sub RefreshData()
        Dim newListViewItem As ListViewItem
        Dim builtIn, enabled As Boolean
        Dim ds As DataSet

        ' Clearing first makes a refresh replace rows instead of appending to them. A Nothing
        ' result leaves the list empty.
        Me.ListViewTasks.Items.Clear()

        Dim items As New ArrayList(Of Item)
        items.Add(New Item("ScheduleSys", ScheduleSys))
        ds = CommonData.DataAccess.GetScheduleAction(items, True)
        If ds Is Nothing Then Exit Sub
        If ds.Tables.Count > 0 Then
            For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                'Add the items to the listview
                newListViewItem = New ListViewItem
                newListViewItem.Text = CStr(ds.Tables(0).Rows(i).Item("ScheduleActionName"))
                ' Enabled and IsBuiltIn become Yes/No text; for example, Enabled 1 and IsBuiltIn 0
                ' give "Yes" then "No". Convert.ToBoolean throws on DBNull, and that exception
                ' reaches the caller's Try block.
                enabled = Convert.ToBoolean(ds.Tables(0).Rows(i).Item("Enabled"))
                If enabled = True Then
                    newListViewItem.SubItems.Add("Yes")
                Else
                    newListViewItem.SubItems.Add("No")
                End If
                builtIn = Convert.ToBoolean(ds.Tables(0).Rows(i).Item("IsBuiltIn"))
                If builtIn = True Then
                    newListViewItem.SubItems.Add("Yes")
                Else
                    newListViewItem.SubItems.Add("No")
                End If
                newListViewItem.SubItems.Add(Convert.ToString(ds.Tables(0).Rows(i).Item("ScheduleActionTypeName")))
                ' Stores the row's ScheduleActionSys key in the item's Tag, alongside the
                ' displayed columns.
                newListViewItem.Tag = ds.Tables(0).Rows(i).Item("ScheduleActionSys")
                Me.ListViewTasks.Items.Add(newListViewItem)
            Next
        End If
    End Sub

    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        Try
            CommonData.CustomActions.OpenHelp("schedules.htm#tasksinschedule")
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

End Class
