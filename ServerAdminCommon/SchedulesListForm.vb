' Shows the schedules returned by DataAccess.GetSchedule in a list view and lets the user add,
' edit or delete them. LoadSchedules rebuilds the list from scratch and stores each row's
' ScheduleSys key in the item's Tag, which edit and delete later read back to identify the
' schedule. The add and edit dialogs reload the list only when they return OK. Loading the form
' subscribes to the database-settings change event, which also reloads, and disposal removes that
' subscription. After each load the selection handler runs so the edit and delete controls match
' the selection, with delete kept off for built-in schedules.
Imports HelperLibrary
Imports System.Windows.Forms

Public Class SchedulesListForm
    Implements IHandleService

    ''' <summary>
    ''' Subitems are added as built-in flag, type text, then description; the selection handler
    ''' reads the flag through chIsBuiltIn.Index, so that column must stay second.
    ''' </summary>
    Private Sub LoadSchedules()
        Try
            ListViewSchedules.Items.Clear()
            Dim ds As DataSet = DataAccess.GetSchedule(Nothing, True)
            ' A missing DataSet or one with no tables leaves the list empty, but the description
            ' column is still resized.
            If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
                Dim lvi As ListViewItem
                Dim counter As Int32
                For counter = 0 To ds.Tables(0).Rows.Count - 1
                    lvi = New ListViewItem
                    lvi.Text = ds.Tables(0).Rows(counter)("ScheduleName")
                    Dim value As String = ""
                    ' The literal Yes is also what ListViewSchedules_SelectedIndexChanged compares
                    ' against to block deletion, so this display text doubles as data.
                    If CBool(ds.Tables(0).Rows(counter)("IsBuiltIn")) = True Then
                        value = "Yes"
                    Else
                        value = "No"
                    End If
                    lvi.SubItems.Add(value)
                    ' The numeric type code is matched against FETScheduleType members; for
                    ' example, a RunOnce row shows Run Once in the type column.
                    Dim intType As Int32 = CInt(ds.Tables(0).Rows(counter)("ScheduleTypeSys"))
                    If intType = FETScheduleType.NoSchedule Then
                        lvi.SubItems.Add("None")
                    ElseIf intType = FETScheduleType.Startup Then
                        lvi.SubItems.Add("On Startup")
                    ElseIf intType = FETScheduleType.Recurrent Then
                        lvi.SubItems.Add("Recurrent")
                    ElseIf intType = FETScheduleType.RunOnce Then
                        lvi.SubItems.Add("Run Once")
                    End If
                    ' Convert.ToString turns a DBNull description into an empty string, and the
                    ' same text fills both the tooltip and the description column.
                    lvi.ToolTipText = Convert.ToString(ds.Tables(0).Rows(counter)("Description"))
                    lvi.SubItems.Add(lvi.ToolTipText)
                    ' Edit parses this key with Integer.Parse, while delete passes it unchanged as
                    ' the ScheduleSys item.
                    lvi.Tag = ds.Tables(0).Rows(counter)("ScheduleSys")
                    ListViewSchedules.Items.Add(lvi)
                Next
            End If
            ' Sizing runs after all rows are added because ColumnContent measures only the items
            ' already present.
            ListViewSchedules.AutoResizeColumn(chDescription.Index, ColumnHeaderAutoResizeStyle.ColumnContent)
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex, "Error")
        End Try
    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click, AddToolStripMenuItem.Click
        ' Using disposes the dialog on every outcome; cancelling leaves the list as it was.
        Using f As DefineScheduleForm = New DefineScheduleForm
            If f.ShowDialog() = Windows.Forms.DialogResult.OK Then
                LoadSchedules()
            End If
        End Using
    End Sub

    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click, EditToolStripMenuItem.Click
        Try
            ' Double-clicking reaches this path even when the Edit button is disabled, so the
            ' selection check is still needed here.
            If ListViewSchedules.SelectedItems.Count = 0 Then
                AdvMessageBoxExt.Show("Select a Schedule to Edit.", "Warning", AdvMessageBoxIcon.Warning)
                Exit Sub
            End If
            Using f As DefineScheduleForm = New DefineScheduleForm
                With f
                    ' Only the first selected item is edited, and its key is assigned before the
                    ' modal ShowDialog call.
                    .scheduleSys = Integer.Parse(ListViewSchedules.SelectedItems(0).Tag)
                    If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                        LoadSchedules()
                    End If
                End With
            End Using
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click, DeleteToolStripMenuItem.Click
        Try
            ' With no selection, or more than one, the click does nothing and shows no warning.
            If ListViewSchedules.SelectedItems.Count = 1 Then
                If MessageBox.Show("Are you sure you want to delete the Schedule named '" & ListViewSchedules.SelectedItems(0).Text & "' and all of it's related details?", "Confirm Delete", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    Dim al As ArrayList(Of Item) = New ArrayList(Of Item)
                    al.Add(New Item("ScheduleSys", ListViewSchedules.SelectedItems(0).Tag))
                    DataAccess.DeleteSchedule(al)
                    ' The item is removed locally instead of reloading; if DeleteSchedule throws,
                    ' the outer handler reports it and the item stays.
                    ListViewSchedules.Items.RemoveAt(ListViewSchedules.SelectedIndices(0))
                    ' This inner Try keeps a refresh failure from being reported as a delete
                    ' failure after the schedule is already gone.
                    Try
                        If ServiceInfo IsNot Nothing Then
                            ServiceInfo.RefreshSchedulesWithActions()
                        End If
                    Catch ex As Exception
                        AdvMessageBoxExt.Show(ex)
                    End Try
                End If
            End If
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex, "Error")
        End Try
    End Sub

    Private Sub ListViewSchedules_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewSchedules.DoubleClick
        ' Double-click reuses the edit path; btnEdit_Click ignores its sender and arguments.
        btnEdit_Click(Nothing, Nothing)
    End Sub

    Private Sub DBSettingsChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            LoadSchedules()
            ' After the rebuild, the buttons are re-evaluated so they match the new selection
            ' state; errors here go to the log, not a message box.
            ListViewSchedules_SelectedIndexChanged(Me, EventArgs.Empty)
        Catch ex As Exception
            DACommon.DALogReport.WriteLine(ex)
        End Try
    End Sub

    Private Sub SchedulesListForm_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Try
            ' Unsubscribing stops the settings event from calling LoadSchedules on a disposed
            ' form.
            RemoveHandler DataAccess.Settings.DBSettingsChanged, AddressOf DBSettingsChanged
        Catch ex As Exception
            DACommon.DALogReport.WriteLine(ex)
        End Try
    End Sub

    Private Sub SchedulesListForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            SetDefaultFonts(Me)
            Icon = My.Resources.ClockSchedule
            ' The form subscribes before the first load, so a settings change arriving afterwards
            ' triggers a reload.
            AddHandler DataAccess.Settings.DBSettingsChanged, AddressOf DBSettingsChanged
            LoadSchedules()
            ListViewSchedules_SelectedIndexChanged(Me, EventArgs.Empty)
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    Public Sub ServiceStarted() Implements IHandleService.ServiceStarted
    End Sub

    Public Sub ServiceStopped() Implements IHandleService.ServiceStopped
    End Sub

    Public Sub ServiceStatusChanged(ByVal state As String) Implements IHandleService.ServiceStatusChanged
        Try
        Catch ex As Exception
            DACommon.DALogReport.WriteLine(ex)
        End Try
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        Try
            CustomActions.OpenHelp("schedules.htm")
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    Private Sub ListViewSchedules_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewSchedules.SelectedIndexChanged
        Try
            If ListViewSchedules.SelectedIndices.Count > 0 Then
                ' The comparison ignores case. A Yes in the built-in column disables only delete,
                ' so built-in schedules stay editable.
                Dim isBuiltIn As Boolean = String.Compare(ListViewSchedules.Items(ListViewSchedules.SelectedIndices(0)).SubItems(chIsBuiltIn.Index).Text, "Yes", True) = 0
                If isBuiltIn Then
                    btnDelete.Enabled = False
                    DeleteToolStripMenuItem.Enabled = False
                Else
                    btnDelete.Enabled = True
                    DeleteToolStripMenuItem.Enabled = True
                End If
                btnEdit.Enabled = True
                EditToolStripMenuItem.Enabled = True
            Else
                ' With nothing selected, both edit and delete are disabled in both the buttons and
                ' the context menu.
                btnDelete.Enabled = False
                DeleteToolStripMenuItem.Enabled = False
                btnEdit.Enabled = False
                EditToolStripMenuItem.Enabled = False
            End If
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub
End Class
