' A user control that lists scheduled SQL task actions and lets the user create, edit, delete,
' enable or disable, and run them. The list comes from one of two sources. When the Windows
' service is not running, it is read directly from the database through DataAccess. When the
' service is running, it arrives from a duplex WCF client whose callbacks,
' GetSQLScheduleActionResult and RunScheduleActionResult, push results back. The ScheduledTasks
' property hands out that client, or Nothing while the service is down, and every action branches
' on that. Service state changes arrive through the IHandleService methods. Blocking service calls
' run on a BackgroundWorker, and callbacks are marshalled onto the UI thread with BeginInvoke.
Imports System.ComponentModel
Imports System.ServiceModel
Imports HelperLibrary
Imports DACommon
Imports System.ServiceProcess

Public Class SQLTasksUC
    Implements ScheduledTasksService.IScheduledTasksCallback
    Implements IHandleService

    ''' <summary>
    ''' Cached duplex client. Only the ScheduledTasks getter creates, aborts or replaces it, so read
    ''' it through that property and not directly.
    ''' </summary>
    Private ScheduleTasksField As ScheduledTasksService.ScheduledTasksClient

    ''' <summary>
    ''' Returns a live client or Nothing, and callers treat Nothing as "fall back to the database".
    ''' Reading this property can create a new channel and register a callback as a side effect.
    ''' </summary>
    Private ReadOnly Property ScheduledTasks As ScheduledTasksService.IScheduledTasks
        Get
            ' While the controller is missing or the service is not Running, no client is built at
            ' all, so the WCF endpoint is never contacted.
            If (Controller Is Nothing OrElse Controller.Status <> ServiceProcess.ServiceControllerStatus.Running) Then Return Nothing

            ' A faulted, closing or closed channel cannot be reused. The URI comparison also
            ' rebuilds the client when BaseUri no longer matches the endpoint it was created for.
            If ScheduleTasksField Is Nothing OrElse
                    ScheduleTasksField.State = CommunicationState.Faulted OrElse
                    ScheduleTasksField.State = CommunicationState.Closed OrElse
                    ScheduleTasksField.State = CommunicationState.Closing OrElse
                    ScheduleTasksField.Endpoint.ListenUri.AbsoluteUri <> BaseUri.AbsoluteUri + "/ScheduledTasks" Then

                If ScheduleTasksField IsNot Nothing Then
                    ' Abort is used instead of Close because Close on a faulted channel throws.
                    ScheduleTasksField.Abort()
                End If
                ' Wrapping Me in the InstanceContext makes the service's callbacks land on this
                ' control's IScheduledTasksCallback methods.
                Dim instanceContext As InstanceContext = New InstanceContext(Me)
                ScheduleTasksField = New ScheduledTasksService.ScheduledTasksClient(instanceContext, "DefaultEndPoint", BaseUri.AbsoluteUri + "/ScheduledTasks")
                ' Registration tells the service to push results to this instance. It is undone by
                ' UnregisterCallback when the parent form closes.
                ScheduleTasksField.RegisterCallback()
            End If

            Return ScheduleTasksField
        End Get
    End Property

    ''' <summary>
    ''' Detaches the two handlers attached in Load, so the parent form and the settings event stop
    ''' calling into a disposed control.
    ''' </summary>
    Private Sub SQLTasksUC_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        Try
            If ParentForm IsNot Nothing Then RemoveHandler ParentForm.FormClosed, AddressOf ParentForm_Closed
            RemoveHandler DataAccess.Settings.DBSettingsChanged, AddressOf btnRefresh_Click
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex, "Error", AdvMessageBoxIcon.Err)
        End Try
    End Sub

    Private Sub SQLTasksUC_Load(sender As Object, e As EventArgs) Handles MyClass.Load
        Try
            SetDefaultFonts(Me)
            ' In the designer there is no service or parent form, so everything past font setup is
            ' skipped.
            If DesignMode Then Return
            ssSqlTask.ShowProgress(False)
            ssSqlTask.ShowStatus(False)
            InitWCF()
            ' ParentForm is expected to exist once Load fires.
            AddHandler ParentForm.FormClosed, AddressOf ParentForm_Closed
            ' A change to database settings reuses the Refresh handler, so the list is reloaded
            ' against the new settings.
            AddHandler DataAccess.Settings.DBSettingsChanged, AddressOf btnRefresh_Click
            ' Runs the selection handler once with nothing selected, which starts Edit and Delete
            ' disabled.
            ListViewSQLTasks_SelectedIndexChanged(sender, e)
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex, "Error", AdvMessageBoxIcon.Err)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the current service status, then takes the started path (ask the service for the list)
    ''' or the stopped path (read the database).
    ''' </summary>
    Private Sub InitWCF()
        ssSqlTask.SetService(ServiceStatus)

        If Controller.Status = ServiceControllerStatus.Running Then
            ServiceStarted()
        Else
            ServiceStopped()
        End If
    End Sub

    Private Sub ParentForm_Closed(sender As Object, e As FormClosedEventArgs)
        Try
            ' Reading ScheduledTasks here may build a fresh client just to unregister it. Failures
            ' are only logged because the form is already closing.
            If ScheduledTasks IsNot Nothing Then ScheduledTasks.UnregisterCallback()
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Asks for schedule actions whose ScheduleActionTypeSys is 3. enforceOnline is passed straight
    ''' through to DataAccess.
    ''' </summary>
    Private Function LoadSQLTasksFromDB(Optional ByVal enforceOnline As Boolean = True) As DataSet
        Dim conditions As ArrayList(Of Item)
        Dim ds As DataSet = Nothing

        conditions = New ArrayList(Of Item)
        conditions.Add(New Item("ScheduleActionTypeSys", 3))

        ds = DataAccess.GetScheduleAction(conditions, enforceOnline)

        Return ds
    End Function

    ''' <summary>
    ''' Rebuilds the list from the database when SQLTaskList is Nothing, otherwise from the array
    ''' the service pushed. The selection is kept across the rebuild by matching each row's Tag (its
    ''' ScheduleActionSys).
    ''' </summary>
    Private Sub LoadSQLTasks(ByVal SQLTaskList() As ScheduledTasksService.ScheduleActionInfo)
        Dim lvitem As ListViewItem
        Dim enabled As String
        Dim isBuiltIn As String
        Dim scheduleType As HelperLibrary.ScheduleEngine.ScheduleType
        Dim sqlActionSys As Integer
        Dim scheduleSys As Integer
        Dim selectedActionSysArray As ArrayListSlim(Of Integer)
        Dim ds As DataSet = Nothing, schedules As DataSet = Nothing

        If Me.IsDisposed Then Exit Sub
        If ListViewSQLTasks Is Nothing Then Exit Sub

        ' BinaryAdd keeps the values sorted so the BinarySearch calls below work. For example, if
        ' rows tagged 7 and 3 were selected, the array is [3, 7]. A reloaded row tagged 7 is then
        ' found at index 1, which is at least 0, so it is reselected.
        selectedActionSysArray = New ArrayListSlim(Of Integer)

        For Each item As Integer In ListViewSQLTasks.SelectedIndices()
            selectedActionSysArray.BinaryAdd(Convert.ToInt32(ListViewSQLTasks.Items(item).Tag))
        Next

        ' Both database queries run before the list is cleared, so the old rows stay visible while
        ' they execute.
        If SQLTaskList Is Nothing Then
            ds = LoadSQLTasksFromDB()
            schedules = DataAccess.GetSchedule(Nothing, True)
        End If

        ' Layout is suspended while rows are added and resumed once at the end.
        ListViewSQLTasks.SuspendLayout()
        ListViewSQLTasks.Items.Clear()

        If SQLTaskList Is Nothing Then
            If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
                If ds.Tables(0).Rows.Count > 0 Then

                    ' Subitems follow column order: enabled, built-in, schedule name, schedule
                    ' type, last run, next-run slot, description. If no schedule row matches
                    ' ScheduleSys, only the first two subitems are added.
                    For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                        scheduleSys = ds.Tables(0).Rows(i)("ScheduleSys")

                        lvitem = New ListViewItem

                        lvitem.Text = ds.Tables(0).Rows(i)("ScheduleActionName")

                        ' The Enabled and IsBuiltIn values are fetched as Object, and the If
                        ' operator converts them to Boolean.
                        enabled = If(ds.Tables(0).Rows(i)("Enabled"), "Yes", "No")
                        isBuiltIn = If(ds.Tables(0).Rows(i)("IsBuiltIn"), "Yes", "No")
                        lvitem.SubItems.Add(enabled)
                        lvitem.SubItems.Add(isBuiltIn)

                        If schedules IsNot Nothing AndAlso schedules.Tables.Count > 0 Then

                            For Each schedule As DataRow In schedules.Tables(0).Rows
                                If schedule.Field(Of Integer)("ScheduleSys") = scheduleSys Then
                                    lvitem.SubItems.Add(schedule.Field(Of String)("ScheduleName"))
                                    scheduleType = CType(schedule.Field(Of Integer)("ScheduleTypeSys"), HelperLibrary.ScheduleEngine.ScheduleType)

                                    ' If the type is none of these three, no subitem is added, and
                                    ' the later values move one column to the left.
                                    If scheduleType = ScheduleEngine.ScheduleType.StartupRun Then
                                        lvitem.SubItems.Add("On Startup")
                                    ElseIf scheduleType = ScheduleEngine.ScheduleType.Recurrent Then
                                        lvitem.SubItems.Add("Recurrent")
                                    ElseIf scheduleType = ScheduleEngine.ScheduleType.OneTime Then
                                        lvitem.SubItems.Add("Run Once")
                                    End If

                                    ' LastRuntime is nullable. Convert.ToString on Nothing yields
                                    ' an empty string, so rows that never ran show a blank cell.
                                    lvitem.SubItems.Add(Convert.ToString(ds.Tables(0).Rows(i).Field(Of Date?)("LastRuntime")))
                                    ' In the database path, the slot the service path fills with
                                    ' NextRuntime holds this note for enabled tasks and stays
                                    ' empty for disabled ones.
                                    lvitem.SubItems.Add(If(ds.Tables(0).Rows(i)("Enabled"), "[Service is not running]", String.Empty))
                                    lvitem.ToolTipText = Convert.ToString(schedule.Field(Of String)("Description"))
                                    lvitem.SubItems.Add(lvitem.ToolTipText)
                                End If
                            Next

                        End If
                        ' Tag carries ScheduleActionSys and Name carries ScheduleSys as text.
                        ' Edit, Delete, Enable and Process Now all read the selected row's
                        ' identifiers back from these.
                        sqlActionSys = Convert.ToInt32(ds.Tables(0).Rows(i)("ScheduleActionSys"))
                        lvitem.Tag = sqlActionSys
                        lvitem.Name = ds.Tables(0).Rows(i)("ScheduleSys")
                        ListViewSQLTasks.Items.Add(lvitem)

                        If selectedActionSysArray.BinarySearch(sqlActionSys) >= 0 Then
                            lvitem.Selected = True
                        End If
                    Next

                End If
            End If
        Else
            For Each action In SQLTaskList
                ' Service entries without a ScheduleSys are skipped, because Name must hold that
                ' value for Process Now to parse.
                If action.ScheduleSys.HasValue Then
                    lvitem = New ListViewItem

                    lvitem.Text = action.ActionName

                    enabled = If(action.Enabled, "Yes", "No")
                    isBuiltIn = If(action.IsBuiltIn, "Yes", "No")
                    lvitem.SubItems.Add(enabled)
                    lvitem.SubItems.Add(isBuiltIn)

                    lvitem.SubItems.Add(action.ScheduleName)

                    If action.ScheduleType = ScheduleEngine.ScheduleType.StartupRun Then
                        lvitem.SubItems.Add("On Startup")
                    ElseIf action.ScheduleType = ScheduleEngine.ScheduleType.Recurrent Then
                        lvitem.SubItems.Add("Recurrent")
                    ElseIf action.ScheduleType = ScheduleEngine.ScheduleType.OneTime Then
                        lvitem.SubItems.Add("Run Once")
                    End If

                    lvitem.SubItems.Add(If(action.LastRuntimeStamp.HasValue, action.LastRuntimeStamp.Value.ToString(), String.Empty))
                    lvitem.SubItems.Add(If(action.NextRuntime.HasValue, action.NextRuntime.Value.ToString(), String.Empty))

                    lvitem.ToolTipText = Convert.ToString(action.Description)
                    lvitem.SubItems.Add(lvitem.ToolTipText)

                    lvitem.Tag = action.ActionSys
                    lvitem.Name = action.ScheduleSys.ToString
                    ListViewSQLTasks.Items.Add(lvitem)

                    If selectedActionSysArray.BinarySearch(action.ActionSys) >= 0 Then
                        lvitem.Selected = True
                    End If
                End If
            Next
        End If

        ' With rows present, the description column is sized to its header. With an empty list, it
        ' is sized to its content.
        ListViewSQLTasks.AutoResizeColumn(ColumnHeaderDescription.Index, If(ListViewSQLTasks.Items.Count > 0, ColumnHeaderAutoResizeStyle.HeaderSize, ColumnHeaderAutoResizeStyle.ColumnContent))
        ListViewSQLTasks.ResumeLayout()
    End Sub

    ''' <summary>
    ''' After the dialog returns OK, a running service is asked to Refresh, and the updated list
    ''' comes back through GetSQLScheduleActionResult. Without the service, the list is rebuilt from
    ''' the database here.
    ''' </summary>
    Private Sub btnNew_Click(sender As Object, e As EventArgs) Handles btnNew.Click, NewToolStripMenuItem.Click
        Try
            Using dlg As AddEditScheduledTask = New AddEditScheduledTask
                With dlg
                    .taskSys = -1
                    If .ShowDialog() = DialogResult.OK Then

                        If ScheduledTasks IsNot Nothing Then
                            LoadSQLTasksFromDB()
                            ScheduledTasks.Refresh()
                        Else
                            LoadSQLTasks(Nothing)
                        End If
                    End If
                End With
            End Using
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    Private Sub btnEdit_Click(sender As Object, e As EventArgs) Handles btnEdit.Click, EditToolStripMenuItem.Click
        Try
            ' Edit works on the first selected row only. Its Tag is converted through String and
            ' parsed back to an Int32.
            If ListViewSQLTasks.SelectedItems.Count = 0 Then
                AdvMessageBoxExt.Show("Select a Schedule to Edit.", "Warning", AdvMessageBoxIcon.Warning)
                Exit Sub
            End If

            Using dlg As AddEditScheduledTask = New AddEditScheduledTask
                With dlg
                    .taskSys = Int32.Parse(CType(ListViewSQLTasks.SelectedItems(0).Tag, String))

                    If .ShowDialog() = DialogResult.OK Then

                        If ScheduledTasks IsNot Nothing Then
                            LoadSQLTasksFromDB()
                            ScheduledTasks.Refresh()
                        Else
                            LoadSQLTasks(Nothing)
                        End If
                    End If
                End With
            End Using
            Exit Sub
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click, DeleteToolStripMenuItem.Click
        Try
            ' Delete needs exactly one selected row. Zero or several selected rows show an error
            ' and do nothing.
            If ListViewSQLTasks.SelectedItems.Count <> 1 Then
                AdvMessageBoxExt.Show("Select SQL task first to delete.", "Error", AdvMessageBoxIcon.Err)
                Exit Sub
            End If

            If MessageBox.Show("Are you sure you want to delete this SQL task?", "Confirm Delete SQL Task", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                Dim scheduleActionSys As Integer
                Dim conditions As ArrayList(Of Item)

                scheduleActionSys = Int32.Parse(CType(ListViewSQLTasks.SelectedItems(0).Tag, String))

                conditions = New ArrayList(Of Item)
                conditions.Add(New Item("ScheduleActionSys", scheduleActionSys))

                ' The row is deleted in the database first and then removed from the list locally,
                ' so the view updates even when the service is down.
                DataAccess.DeleteScheduleAction(conditions)

                ListViewSQLTasks.Items.RemoveAt(ListViewSQLTasks.SelectedIndices(0))
            End If

            ' This refresh also runs when the user answers No. Its own Try keeps a service failure
            ' from being reported through the outer handler.
            Try
                If ScheduledTasks IsNot Nothing Then
                    LoadSQLTasksFromDB()
                    ScheduledTasks.Refresh()
                End If
            Catch ex As Exception
                AdvMessageBoxExt.Show(ex)
            End Try
            Exit Sub
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex, "Error", AdvMessageBoxIcon.Err)
        End Try
    End Sub

    Private Sub btnProcessNow_Click(sender As Object, e As EventArgs) Handles btnProcessNow.Click, ProcessNowToolStripMenuItem.Click
        Try
            ' The IsBusy check stops a second run from starting while one is in progress. The
            ' buttons are also disabled until RunWorkerCompleted re-enables them.
            If BackgroundWorkerProcessSQLJobs.IsBusy Then Exit Sub

            If ListViewSQLTasks.SelectedItems.Count > 0 AndAlso ScheduledTasks IsNot Nothing Then
                Dim actionSys As Integer = CType(ListViewSQLTasks.SelectedItems(0).Tag, Integer)
                Dim scheduleSys As Integer = Int32.Parse(ListViewSQLTasks.SelectedItems(0).Name)
                btnProcessNow.Enabled = False
                ProcessNowToolStripMenuItem.Enabled = False
                UseWaitCursor = True
                ' The argument array is positional: action id, schedule id, task name. DoWork
                ' unpacks it in the same order.
                BackgroundWorkerProcessSQLJobs.RunWorkerAsync(New Object() {actionSys, scheduleSys, ListViewSQLTasks.SelectedItems(0).Text})
            Else
                AdvMessageBoxExt.Show("Select SQL task to Process.", "Error", AdvMessageBoxIcon.Err)
            End If
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The service may call back on a non-UI thread, so this method re-posts itself to the UI
    ''' thread. When the control is disposed or has no handle, it calls LoadSQLTasks directly, and
    ''' LoadSQLTasks returns at once if the control is disposed.
    ''' </summary>
    Public Sub GetSQLScheduleActionResult(ByVal SQLActionList() As ScheduledTasksService.ScheduleActionInfo) Implements ScheduledTasksService.IScheduledTasksCallback.GetSQLScheduleActionResult
        Try
            If (Not Me.IsDisposed AndAlso Me.IsHandleCreated AndAlso Me.InvokeRequired) Then
                Me.BeginInvoke(New OneParamSub(AddressOf GetSQLScheduleActionResult), CType(SQLActionList, Object))
            Else
                LoadSQLTasks(SQLActionList)
            End If
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Enables Process Now and asks the service for the list, which arrives later through
    ''' GetSQLScheduleActionResult. Errors here are logged rather than shown.
    ''' </summary>
    Public Sub ServiceStarted() Implements IHandleService.ServiceStarted
        Try
            btnProcessNow.Enabled = True
            ProcessNowToolStripMenuItem.Enabled = True
            ScheduledTasks.GetSQLScheduleAction()
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Without the service, tasks cannot be run from here, so Process Now is disabled and the list
    ''' is rebuilt from the database.
    ''' </summary>
    Public Sub ServiceStopped() Implements IHandleService.ServiceStopped
        Try
            btnProcessNow.Enabled = False
            ProcessNowToolStripMenuItem.Enabled = False
            LoadSQLTasks(Nothing)
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    Public Sub ServiceStatusChanged(ByVal state As String) Implements IHandleService.ServiceStatusChanged
        Try
            ssSqlTask.SetService(state)
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Also invoked by DBSettingsChanged. On any failure the list is emptied and the error is
    ''' logged, so stale rows are not left on screen.
    ''' </summary>
    Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click, RefreshToolStripMenuItem.Click
        Try
            If ScheduledTasks IsNot Nothing Then
                LoadSQLTasksFromDB()
                ScheduledTasks.GetSQLScheduleAction()
            Else
                LoadSQLTasks(Nothing)
            End If
        Catch ex As Exception
            ListViewSQLTasks.Items.Clear()
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    Private Sub ListViewSQLTasks_DoubleClick(sender As Object, e As EventArgs) Handles ListViewSQLTasks.DoubleClick
        ' btnEdit_Click does not use sender or e, so passing Nothing for both is fine.
        btnEdit_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Runs on a worker thread. If ScheduledTasks is Nothing at this point, or the call throws, the
    ''' exception surfaces as e.Error in RunWorkerCompleted.
    ''' </summary>
    Private Sub BackgroundWorkerProcessSQLJobs_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorkerProcessSQLJobs.DoWork
        Dim params() As Object = CType(e.Argument, Object())

        ScheduledTasks.RunScheduleAction(CType(params(0), Integer), CType(params(1), Integer), CType(params(2), String))
    End Sub

    Private Sub BackgroundWorkerProcessSQLJobs_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorkerProcessSQLJobs.RunWorkerCompleted
        Try
            ' When the control is disposed, the run was cancelled or there is no handle, nothing
            ' is restored or shown.
            If Me.IsDisposed OrElse e.Cancelled OrElse Not Me.IsHandleCreated Then Exit Sub

            ' RunWorkerCompleted can arrive off the UI thread here, so the handler re-posts itself
            ' before touching any controls.
            If Me.InvokeRequired Then
                Me.BeginInvoke(New TwoParamsSub(AddressOf BackgroundWorkerProcessSQLJobs_RunWorkerCompleted), New Object() {sender, e})
                Exit Sub
            End If

            UseWaitCursor = False

            btnProcessNow.Enabled = True
            ProcessNowToolStripMenuItem.Enabled = True

            ' A failed run is reported here. A successful run's message arrives separately through
            ' RunScheduleActionResult.
            If e.Error IsNot Nothing Then AdvMessageBoxExt.Show(e.Error, "Error", AdvMessageBoxIcon.Err)
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' TimerRegisterCallback_Tick Event handler
    ''' </summary>
    Private Sub TimerRegisterCallback_Tick(sender As Object, e As EventArgs) Handles TimerRegisterCallback.Tick
        Try
            ' The result is never used. Reading ScheduledTasks makes its getter rebuild and
            ' re-register the client whenever the channel has dropped or the base URI changed.
            ' This is skipped while settings report a first run.
            If DataAccess IsNot Nothing AndAlso DataAccess.Settings IsNot Nothing AndAlso DataAccess.Settings.FirstRun = False Then
                Dim sched As ScheduledTasksService.IScheduledTasks = ScheduledTasks
            End If
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    ''' <summary>
    ''' EnabledToolStripMenuItem_Click Event handler
    ''' </summary>
    Private Sub EnabledToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EnabledToolStripMenuItem.Click
        ' Writes the negation of the menu item's Checked state, which cmsSQLTask_Opening set from
        ' the Enabled column. For example, a row showing "Yes" leaves the item checked, so Enabled
        ' is saved as False.
        Try
            Dim updatedFields As ArrayList(Of Item)
            Dim isSystemTask As Boolean = False

            If ListViewSQLTasks.SelectedIndices.Count > 0 Then
                ' A row whose built-in column reads "Yes" (case-insensitive) is a system task, and
                ' changing it needs an extra confirmation.
                isSystemTask = (String.Compare(ListViewSQLTasks.Items(ListViewSQLTasks.SelectedIndices(0)).SubItems(ColumnHeaderIsBuiltIn.Index).Text, "Yes", True) = 0)

                If isSystemTask AndAlso MessageBox.Show("Are you sure you want to change this system task?", "Save", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.No Then Exit Sub
            End If

            updatedFields = New ArrayList(Of Item)

            If ListViewSQLTasks.SelectedIndices IsNot Nothing AndAlso ListViewSQLTasks.SelectedIndices.Count > 0 Then
                updatedFields.Add(New Item("ScheduleActionSys", ListViewSQLTasks.Items(ListViewSQLTasks.SelectedIndices(0)).Tag))
                updatedFields.Add(New Item("Enabled", Not EnabledToolStripMenuItem.Checked))
                DataAccess.UpdateScheduleAction(updatedFields)

                If ScheduledTasks IsNot Nothing Then
                    LoadSQLTasksFromDB()
                    ScheduledTasks.Refresh()
                Else
                    LoadSQLTasks(Nothing)
                End If
            End If
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' cmsSQLTask_Opening Event handler
    ''' </summary>
    Private Sub cmsSQLTask_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsSQLTask.Opening
        ' Syncs the context menu with the current selection each time it opens.
        Try
            If ListViewSQLTasks.SelectedIndices Is Nothing OrElse ListViewSQLTasks.SelectedIndices.Count = 0 Then
                EnabledToolStripMenuItem.Enabled = False
                EnabledToolStripMenuItem.Checked = False
            Else
                EnabledToolStripMenuItem.Enabled = True
                ' Process Now is offered only for enabled rows. This overrides whatever state
                ' ServiceStarted or ServiceStopped last set.
                ProcessNowToolStripMenuItem.Enabled = (ListViewSQLTasks.Items(ListViewSQLTasks.SelectedIndices(0)).SubItems(ColumnHeaderEnabled.Index).Text = "Yes")
                EnabledToolStripMenuItem.Checked = (ListViewSQLTasks.Items(ListViewSQLTasks.SelectedIndices(0)).SubItems(ColumnHeaderEnabled.Index).Text = "Yes")
            End If
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' btnHelp_Click Event handler
    ''' </summary>
    Private Sub btnHelp_Click(sender As Object, e As EventArgs) Handles btnHelp.Click
        Try
            CustomActions.OpenHelp("sqltasks.htm")
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' ListViewSQLTasks_SelectedIndexChanged Event handler
    ''' </summary>
    Private Sub ListViewSQLTasks_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListViewSQLTasks.SelectedIndexChanged
        ' Built-in tasks can be edited but not deleted. Having no selection disables both Edit and
        ' Delete.
        Try
            If ListViewSQLTasks.SelectedIndices.Count > 0 Then
                Dim isSystemTask As Boolean = (String.Compare(ListViewSQLTasks.Items(ListViewSQLTasks.SelectedIndices(0)).SubItems(ColumnHeaderIsBuiltIn.Index).Text, "Yes", True) = 0)

                If isSystemTask Then
                    btnDelete.Enabled = False
                    DeleteToolStripMenuItem.Enabled = False
                Else
                    btnDelete.Enabled = True
                    DeleteToolStripMenuItem.Enabled = True
                End If

                btnEdit.Enabled = True
                EditToolStripMenuItem.Enabled = True
            Else
                btnDelete.Enabled = False
                DeleteToolStripMenuItem.Enabled = False
                btnEdit.Enabled = False
                EditToolStripMenuItem.Enabled = False
            End If
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the service's run message in the status strip and also pops it up when hasError is
    ''' set. An empty or Nothing message is ignored entirely.
    ''' </summary>
    Public Sub RunScheduleActionResult(ByVal actionSys As Integer, ByVal msg As String, ByVal hasError As Boolean) Implements ScheduledTasksService.IScheduledTasksCallback.RunScheduleActionResult
        Try
            If (Not Me.IsDisposed AndAlso Me.IsHandleCreated AndAlso Me.InvokeRequired) Then
                Me.BeginInvoke(New ThreeParamsSub(AddressOf RunScheduleActionResult), New Object() {actionSys, msg, hasError})
            Else
                If Not String.IsNullOrEmpty(msg) Then
                    ssSqlTask.SetMessage(msg)
                    If hasError Then AdvMessageBoxExt.Show(msg, "Error", AdvMessageBoxIcon.Err)
                End If
            End If
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

End Class
