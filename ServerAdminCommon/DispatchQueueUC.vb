' A WinForms user control that monitors a dispatch job queue through a WCF duplex service and
' shows three lists: the job being processed now, jobs waiting (Assigned or NotProcessed), and
' processed jobs found by a database search. The DispatchQueue property creates the client on
' demand and rebuilds it when it is missing, faulted, closing or aimed at an outdated URI,
' registering this control as the callback target each time. Service callbacks can arrive off the
' UI thread, so each one is moved onto it with BeginInvoke before any list view is touched. The
' processed-jobs search runs on a BackgroundWorker that reads filter controls through Invoke; when
' it finishes, it fills the list and then triggers a live queue refresh. Context menu actions
' restart or reprocess the selected job and then ask the service to rescan the database, while
' overridable hooks let derived controls change filters, flags and row layout.
Imports DACommon
Imports GlobalLibrary
Imports HelperLibrary
Imports System.ServiceModel
Imports System.Collections.Generic
Imports System.ComponentModel

Public Class DispatchQueueUC
    Inherits System.Windows.Forms.UserControl
    Implements DispatchQueueService.IDispatchJobsServiceCallback
    Implements ServerAdminCommon.IHandleService

    ''' <summary>
    ''' Cached duplex client, assigned only inside the DispatchQueue getter so the callback context
    ''' and the URI check stay consistent.
    ''' </summary>
    Private DispatchQueueField As DispatchQueueService.DispatchJobsServiceClient

    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Properties"

    ''' <summary>
    ''' Returns Nothing while CommonData.Controller is missing or not Running, so callers test the
    ''' result before using it.
    ''' </summary>
    Protected ReadOnly Property DispatchQueue() As DispatchQueueService.IDispatchJobsService
        Get
            If CommonData.Controller Is Nothing OrElse _
                CommonData.Controller.Status <> ServiceProcess.ServiceControllerStatus.Running Then Return Nothing

            ' Rebuilds when there is no client, when the channel is Faulted, Closed or Closing, or
            ' when CommonData.BaseUri has changed; e.g. after BaseUri moves to another host, the
            ' listen URI no longer equals BaseUri & "/DispatchQueue" and a new client is created.
            If DispatchQueueField Is Nothing OrElse _
            DispatchQueueField.State = ServiceModel.CommunicationState.Faulted OrElse _
            DispatchQueueField.State = ServiceModel.CommunicationState.Closed OrElse _
            DispatchQueueField.State = ServiceModel.CommunicationState.Closing OrElse _
            DispatchQueueField.Endpoint.ListenUri.AbsoluteUri <> CommonData.BaseUri.AbsoluteUri & "/DispatchQueue" Then
                If DispatchQueueField IsNot Nothing Then
                    ' Abort is used rather than Close because a faulted WCF channel cannot be
                    ' closed gracefully, and the old channel has to be torn down before it is
                    ' replaced.
                    DispatchQueueField.Abort()
                End If
                ' The InstanceContext wraps this control, so service callbacks are delivered to
                ' the IDispatchJobsServiceCallback methods below.
                Dim ctx As New InstanceContext(Me)
                DispatchQueueField = New DispatchQueueService.DispatchJobsServiceClient( _
                ctx, _
                "DefaultEndPoint", _
                CommonData.BaseUri.AbsoluteUri & "/DispatchQueue")

                ' Registers right away so a rebuilt client keeps receiving pushes without waiting
                ' for ServiceStarted to run again.
                DispatchQueueField.RegisterCallback()
            End If

            Return DispatchQueueField
        End Get
    End Property

#End Region 'Properties

#Region "Event Handlers"

    ''' <summary>
    ''' Detaches the handler that Load attached to the shared settings object; otherwise that object
    ''' would keep this disposed control alive and keep calling ButtonRefresh_Click on it.
    ''' </summary>
    Private Sub DispatchQueueUC_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Try
            RemoveHandler CommonData.DataAccess.Settings.DBSettingsChanged, AddressOf ButtonRefresh_Click
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Order matters here: handlers, fonts, status strip, columns, then InitWCF (which may fill the
    ''' lists), then the derived-class hook, and finally the default dates and layout.
    ''' </summary>
    Private Sub DispatchQueueUC_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Does nothing in the designer, so no handlers, service connection or CommonData
            ' access occur at design time.
            If Me.DesignMode Then Exit Sub

            ' A database settings change re-runs the processed-jobs search by reusing the Refresh
            ' button handler.
            AddHandler CommonData.DataAccess.Settings.DBSettingsChanged, AddressOf ButtonRefresh_Click

            CommonData.SetDefaultFonts(Me)

            LabelCurrentlyProcessJob.Font = New Font("Tahoma", 8, FontStyle.Bold)
            LabelUnprocessedJobs.Font = New Font("Tahoma", 8, FontStyle.Bold)
            LabelProcessedJobs.Font = New Font("Tahoma", 8, FontStyle.Bold)

            ssDispatchQueue.tsslStatusLabel.Text = "Last Checked for Jobs:"
            ssDispatchQueue.ShowProgress(False)
            ssDispatchQueue.ShowStatus(True)
            ssDispatchQueue.ShowService(True)

            SetListViewColumns(ListViewProcessedJobs)
            SetListViewColumns(ListViewUnprocessedJobs)
            SetListViewColumns(ListViewCurrentlyProcessJob)

            InitWCF()
            HandleUserControlLoadEvent()

            ' ParentForm must already be set when Load runs; the callback is unregistered when
            ' that form closes.
            AddHandler ParentForm.FormClosed, AddressOf ParentForm_Closed

            Me.Refresh()
            ' Sets the default search window to yesterday through today at midnight; e.g. opened
            ' on the 10th, From is the 9th 00:00 and To is the 10th 00:00.
            DateTimePickerFromDate.Value = Date.Today - TimeSpan.FromDays(1)

            DateTimePickerToDate.Value = Date.Today

            ' The base HandleUserControlLoadEvent hides PanelType, so the search group box shrinks
            ' by that panel's height to close the gap; an override that keeps the panel visible
            ' leaves the height unchanged.
            If Not PanelType.Visible Then GroupBoxSearch.Height -= PanelType.Height
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the service state text and then takes the started or stopped path;
    ''' CommonData.Controller must not be Nothing here, unlike in the DispatchQueue getter.
    ''' </summary>
    Protected Sub InitWCF()
        ssDispatchQueue.SetService(CommonData.ServiceStatus)

        If CommonData.Controller.Status = ServiceProcess.ServiceControllerStatus.Running Then
            ServiceStarted()
        Else
            ServiceStopped()
        End If
    End Sub

    ''' <summary>
    ''' Reading DispatchQueue here may build a new client just to send UnregisterCallback; any
    ''' failure is only logged, so the form still closes.
    ''' </summary>
    Private Sub ParentForm_Closed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        Try
            If DispatchQueue IsNot Nothing Then DispatchQueue.UnregisterCallback()
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Base-class hook run during Load; derived controls override it to keep the type panel and
    ''' port label visible.
    ''' </summary>
    Protected Overridable Sub HandleUserControlLoadEvent()
        PanelType.Visible = False
        LabelListneningPort.Visible = False
    End Sub

    ''' <summary>
    ''' Clear removes both the columns and the items, so calling this also empties the list. The
    ''' nine columns set the sub-item indexes that the GetXFromListView helpers rely on: 1 type, 2
    ''' status, 7 message, 8 status message.
    ''' </summary>
    Protected Overridable Sub SetListViewColumns(ByVal view As ListView)
        view.Clear()

        view.Columns.AddRange(New ColumnHeader() {GetListViewColumn("Sys", 100, 0), _
                                                  GetListViewColumn("Type", 50, 1), _
                                                  GetListViewColumn("Status", 160, 2), _
                                                  GetListViewColumn("Date/Time Inserted", 150, 3), _
                                                  GetListViewColumn("Date/Time Processed", 150, 4), _
                                                  GetListViewColumn("Sent To", 200, 5), _
                                                  GetListViewColumn("Subject", 200, 6), _
                                                  GetListViewColumn("Message", 380, 7), _
                                                  GetListViewColumn("Status Message", 200, 8)})
    End Sub

    ''' <summary>
    ''' Index sets only the display order and matches the position in the AddRange array above.
    ''' </summary>
    Protected Function GetListViewColumn(ByVal Header As String, ByVal Width As Integer, ByVal Index As Integer) As ColumnHeader
        Dim col As New ColumnHeader
        col.DisplayIndex = Index
        col.Text = Header
        col.Width = Width

        Return col
    End Function

    ''' <summary>
    ''' This and the following overridable flags are search parameters for GetDispatchQueueStatus.
    ''' The base values are a latency limit of 0, Server application, dispatch type 1, and printing
    ''' and EDI disabled.
    ''' </summary>
    Protected Overridable Function GetTcpLatencyLimit() As Integer
        Return 0
    End Function

    Protected Overridable Function GetApplicationFlag() As DACommon.ApplicationType
        Return ApplicationType.Server
    End Function

    ''' <summary>
    ''' The background worker calls this one through Me.Invoke, so an override runs on the UI
    ''' thread; the other flag getters run on the worker thread.
    ''' </summary>
    Protected Overridable Function GetDispatchType() As Integer
        Return 1
    End Function

    Protected Overridable Function GetPrintingEnabled() As Boolean
        Return False
    End Function

    Protected Overridable Function GetEDIEnabled() As Boolean
        Return False
    End Function

#Region "IDispatchJobsServiceCallback / IHandleService"

    ''' <summary>
    ''' Callback that delivers the whole queue plus the job in progress; SetListViewsData takes care
    ''' of moving to the UI thread.
    ''' </summary>
    Public Sub SetDispatchQueue(ByVal QueueData() As DispatchQueueService.DispatchJob, _
                                ByVal DispatchJobObj As DispatchQueueService.DispatchJob) Implements DispatchQueueService.IDispatchJobsServiceCallback.SetDispatchQueue
        SetListViewsData(QueueData, DispatchJobObj)
    End Sub

    ''' <summary>
    ''' Read by the background worker before searching; when it returns True the search is skipped,
    ''' e.Result stays Nothing and the processed list stays empty.
    ''' </summary>
    Protected Overridable Function GetMaintenanceMode() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Replaces the current-job row and the waiting list with a fresh copy of the service's view,
    ''' instead of merging it with the old contents.
    ''' </summary>
    Protected Sub SetListViewsData(ByVal QueueData() As DispatchQueueService.DispatchJob, _
                                   ByVal DispatchJobObj As DispatchQueueService.DispatchJob)
        ' Checked first because calling BeginInvoke on a disposed control throws.
        If Me.IsDisposed Then Exit Sub
        Try
            ' InvokeRequired is False before the handle exists, so in that case execution falls
            ' through and the lists are updated on the calling thread.
            If Me.IsHandleCreated AndAlso Me.InvokeRequired Then
                BeginInvoke(New TwoParamsSub(AddressOf SetListViewsData), QueueData, DispatchJobObj)
                Exit Sub
            End If
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try

        Try
            ListViewCurrentlyProcessJob.Items.Clear()
            If DispatchJobObj IsNot Nothing Then GetListViewItemFromDispatchJob(DispatchJobObj, ListViewCurrentlyProcessJob)

            ListViewUnprocessedJobs.Items.Clear()
            If QueueData IsNot Nothing Then
                For Each row As DispatchQueueService.DispatchJob In QueueData
                    ' Only Assigned and NotProcessed jobs belong in the waiting list; jobs with
                    ' any other status in QueueData are dropped.
                    If row.Status = AvailableStatusTypes.Assigned OrElse _
                        row.Status = AvailableStatusTypes.NotProcessed Then GetListViewItemFromDispatchJob(row, ListViewUnprocessedJobs)
                Next
            End If
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one row in the nine-column layout, with Date/Time Processed left blank. For the
    ''' message and status message, Tag keeps the multi-line text used by the viewer dialogs, while
    ''' Text holds a one-line form for the grid. EmailOptions must not be Nothing.
    ''' </summary>
    Protected Overridable Sub GetListViewItemFromDispatchJob(ByVal DispatchJobObj As DispatchQueueService.DispatchJob, _
                                                             ByVal view As ListView)
        Dim newitem As ListViewItem = view.Items.Add(DispatchJobObj.DispatchQueueSys.ToString)
        newitem.Tag = DispatchJobObj.DispatchQueueSys
        newitem.SubItems.Add(CommonDataAccess.GetDispatchTypeText(CInt(DispatchJobObj.DispatchType)))
        newitem.SubItems.Add(GetStatusText(DispatchJobObj.Status, DispatchJobObj.DispatchType))
        newitem.SubItems.Add(DispatchJobObj.DateTimeInserted.ToString)
        newitem.SubItems.Add("")
        newitem.SubItems.Add(DispatchJobObj.EmailOptions.ToAddress)
        newitem.SubItems.Add(DispatchJobObj.EmailOptions.Subject)

        ' Two passes are made: the first normalises breaks to Environment.NewLine for the Tag, and
        ' the second flattens that result to spaces. E.g. "a\r\nb" becomes "a\r\nb" and then "a
        ' b".
        Dim fixedMsg = FixStringCrLf(DispatchJobObj.EmailOptions.Message)
        Dim lsi As New ListViewItem.ListViewSubItem()
        lsi.Text = CStr(FixStringCrLf(CStr(fixedMsg), False))
        lsi.Tag = fixedMsg
        newitem.SubItems.Add(lsi)

        newitem.SubItems.Add(FixStringCrLf(DispatchJobObj.StatusMessage, False))
        ' Count - 1 refers to the sub-item just added, so it receives the version of the status
        ' message that keeps its line breaks.
        newitem.SubItems(newitem.SubItems.Count - 1).Tag = FixStringCrLf(DispatchJobObj.StatusMessage)
    End Sub

    ''' <summary>
    ''' Drops every LF, then replaces every CR with Environment.NewLine or a single space; null or
    ''' empty input gives String.Empty. A break made only of LF is lost, e.g. "a\nb" becomes "ab".
    ''' Without an As clause the function returns Object, which is why callers wrap it in CStr.
    ''' </summary>
    Public Shared Function FixStringCrLf(ByVal str As String, Optional ByVal supportNewLine As Boolean = True)
        If String.IsNullOrEmpty(str) Then Return String.Empty

        Dim fixedStr = str.Replace(vbLf, String.Empty)
        fixedStr = fixedStr.Replace( _
            vbCr, If(supportNewLine, Environment.NewLine(), " "))
        Return fixedStr
    End Function

    ''' <summary>
    ''' Uses the same row layout as GetListViewItemFromDispatchJob, but fills it from a search
    ''' result row; DBNull type and status become empty cells. DirectCast requires DispatchQueueSys
    ''' to hold a boxed Integer.
    ''' </summary>
    Protected Overridable Sub GetListViewItemFromDataRow(ByVal row As DataRow, ByVal view As ListView)
        Dim newitem As ListViewItem = view.Items.Add(row.Item("DispatchQueueSys").ToString)
        newitem.Tag = DirectCast(row.Item("DispatchQueueSys"), Integer)
        ' Stays 0 when DispatchType is DBNull, and that 0 is still passed to GetStatusText below.
        Dim dispatchType As Integer = 0
        If Not TypeOf row("DispatchType") Is DBNull Then
            dispatchType = Convert.ToInt32(row("DispatchType"))
            newitem.SubItems.Add(CommonDataAccess.GetDispatchTypeText(dispatchType))
        Else
            newitem.SubItems.Add("")
        End If

        If Not TypeOf row("Status") Is DBNull Then
            Dim status As Integer = Convert.ToInt32(row("Status"))
            newitem.SubItems.Add(GetStatusText(CType(status, AvailableStatusTypes), CType(dispatchType, DispatchQueueService.AvailableDispatchTypes)))
        Else
            newitem.SubItems.Add("")
        End If

        newitem.SubItems.Add(row.Item("DateTimeInserted").ToString)
        newitem.SubItems.Add(row.Item("DateTimeProcessed").ToString)
        newitem.SubItems.Add(row.Item("ToAddress").ToString)
        newitem.SubItems.Add(row.Item("Subject").ToString)

        ' Unlike the other columns, Message is read with CStr, which throws on DBNull, so each row
        ' needs a Message value.
        Dim fixedMsg = FixStringCrLf(CStr(row.Item("Message")))
        Dim lsi As New ListViewItem.ListViewSubItem()
        lsi.Text = CStr(FixStringCrLf(CStr(fixedMsg), False))
        lsi.Tag = fixedMsg
        newitem.SubItems.Add(lsi)

        ' Any value that is not a String, including DBNull, gives an empty cell and an empty Tag,
        ' so the status message viewer then shows nothing.
        If TypeOf row("StatusMessage") Is String Then
            newitem.SubItems.Add(FixStringCrLf(row.Item("StatusMessage").ToString, False))
            newitem.SubItems(newitem.SubItems.Count - 1).Tag = FixStringCrLf(row.Item("StatusMessage").ToString)
        Else
            newitem.SubItems.Add("")
            newitem.SubItems(newitem.SubItems.Count - 1).Tag = ""
        End If
    End Sub

    ''' <summary>
    ''' Maps a status to display text, with Completed split by dispatch type. A Completed job of any
    ''' other type, or any status not listed, gives "". The context menu compares this text with the
    ''' StatusMessages constants, so changing these texts changes how the menu behaves.
    ''' </summary>
    Protected Shared Function GetStatusText(ByVal Status As AvailableStatusTypes, ByVal DispatchType As DispatchQueueService.AvailableDispatchTypes) As String
        If Status = AvailableStatusTypes.NotProcessed Then
            Return DACommon.StatusMessages.NotProcessed
        ElseIf Status = AvailableStatusTypes.Assigned Then
            Return DACommon.StatusMessages.Assigned
        ElseIf Status = AvailableStatusTypes.Printing Then
            Return DACommon.StatusMessages.Printing
        ElseIf Status = AvailableStatusTypes.EMailing Then
            Return DACommon.StatusMessages.Emailing
        ElseIf Status = AvailableStatusTypes.EDIing Then
            Return DACommon.StatusMessages.EDIing
        ElseIf Status = AvailableStatusTypes.Completed Then
            If DispatchType = DispatchQueueService.AvailableDispatchTypes.Print Then
                Return DACommon.StatusMessages.Printed
            ElseIf DispatchType = DispatchQueueService.AvailableDispatchTypes.Email Then
                Return DACommon.StatusMessages.EMailed
            ElseIf DispatchType = DispatchQueueService.AvailableDispatchTypes.EDI Then
                Return DACommon.StatusMessages.EDIed
            End If
        ElseIf Status = AvailableStatusTypes.CancelledSys Then
            Return DACommon.StatusMessages.Cancelled
        ElseIf Status = AvailableStatusTypes.Error Then
            Return DACommon.StatusMessages.ErrorMessage
        End If
        Return ""
    End Function

#End Region 'IDispatchJobsServiceCallback Methods

#Region "Context Menu"

    ''' <summary>
    ''' SourceControl is the list view that was right-clicked; the menu is cancelled when no row is
    ''' selected or when the service reports maintenance mode.
    ''' </summary>
    Private Sub ContextMenuStripDispatchJobs_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStripDispatchJobs.Opening
        Try
            Dim sourceListView As ListView = DirectCast(ContextMenuStripDispatchJobs.SourceControl, ListView)
            If sourceListView.SelectedIndices.Count = 0 OrElse _
                (CommonData.ServiceInfo IsNot Nothing AndAlso CommonData.ServiceInfo.GetMaintenanceMode) Then
                e.Cancel = True
                Exit Sub
            End If

            HandleDisptachJobsContextMenu(sourceListView)
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the reprocess item's label from the selected status. HandleReprocessJob later looks for
    ''' "Restart" in that label, so the two must stay in step. E.g. Emailed gives "Re-Email", which
    ''' leads to ReprintJob, while Emailing gives "Restart Email", which leads to a status reset.
    ''' </summary>
    Protected Overridable Sub HandleDisptachJobsContextMenu(ByVal sourceListView As ListView)
        Dim statusText = GetStatusTextFromListView(sourceListView)
        If statusText = DACommon.StatusMessages.Assigned _
            OrElse statusText = DACommon.StatusMessages.ErrorMessage Then
            ToolStripMenuItemReprocessJob.Text = "Restart"
        ElseIf statusText = DACommon.StatusMessages.EMailed Then
            ToolStripMenuItemReprocessJob.Text = "Re-Email"
        ElseIf statusText = DACommon.StatusMessages.Emailing Then
            ToolStripMenuItemReprocessJob.Text = "Restart Email"
        Else
            ToolStripMenuItemReprocessJob.Text = "Reprocess Job"
        End If
    End Sub

    ''' <summary>
    ''' These helpers read the first selected item by sub-item position, so they depend on the
    ''' column order set in SetListViewColumns and need at least one row selected.
    ''' </summary>
    Protected Overridable Function GetStatusTextFromListView(ByVal RequiredListView As ListView) As String
        Return RequiredListView.SelectedItems(0).SubItems(2).Text
    End Function

    Protected Overridable Function GetDispatchSysFromListView(ByVal RequiredListView As ListView) As String
        Return RequiredListView.SelectedItems(0).Text
    End Function

    ''' <summary>
    ''' Reads the Tag, so the dialog gets the multi-line status message rather than the flattened
    ''' cell text.
    ''' </summary>
    Protected Overridable Function GetStatusMessageFromListView(ByVal RequiredListView As ListView) As String
        Return CStr(RequiredListView.SelectedItems(0).SubItems(8).Tag)
    End Function

    ''' <summary>
    ''' Also runs on a double-click in the processed list; when the menu has no source control, the
    ''' list view that sent the event is used instead.
    ''' </summary>
    Private Sub ToolStripMenuItemViewStatusMessage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemViewStatusMessage.Click, _
         ListViewProcessedJobs.DoubleClick
        Try
            Dim sourceListView As ListView = CType(ContextMenuStripDispatchJobs.SourceControl, ListView)
            If sourceListView Is Nothing Then sourceListView = TryCast(sender, ListView)
            If sourceListView Is Nothing Then Exit Sub

            ' The dialog is modal and is disposed by Using once it closes.
            Using StatusMessageDlg As New LargeMessageForm
                With StatusMessageDlg
                    .Text = "Status Message"
                    .MessageHeader = String.Format("Status Message for Dispatch Item {0}", _
                                                   GetDispatchSysFromListView(sourceListView))
                    .Message = GetStatusMessageFromListView(sourceListView)
                    .ShowDialog()
                End With
            End Using
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The Tag of the message column holds the message with its line breaks kept.
    ''' </summary>
    Protected Overridable Function GetMessageFromListView(ByVal RequiredListView As ListView) As String
        Return CStr(RequiredListView.SelectedItems(0).SubItems(7).Tag)
    End Function

    ''' <summary>
    ''' Reached only from the context menu, so SourceControl is the list view that was
    ''' right-clicked.
    ''' </summary>
    Private Sub ToolStripMenuItemViewMessage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemViewMessage.Click
        Try
            Dim sourceListView As ListView = CType(ContextMenuStripDispatchJobs.SourceControl, ListView)

            Using MessageDlg As New LargeMessageForm
                With MessageDlg
                    .Text = "Message"
                    .MessageHeader = String.Format("Message for Dispatch Item {0}", _
                        GetDispatchSysFromListView(sourceListView))
                    .Message = GetMessageFromListView(sourceListView)
                    .ShowDialog()
                End With
            End Using
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    Private Sub ToolStripMenuItemReprocessJob_Click(ByVal sender As Object, _
                                                    ByVal e As System.EventArgs) Handles ToolStripMenuItemReprocessJob.Click
        Try
            HandleReprocessJob()
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    Protected Overridable Function GetDispatchTypeTextFromListView(ByVal RequiredListView As ListView) As String
        Return RequiredListView.SelectedItems(0).SubItems(1).Text
    End Function

    ''' <summary>
    ''' A label containing "Restart" resets the job to NotProcessed; any other label calls
    ''' ReprintJob. After either action the service is asked to rescan the database. The type text
    ''' is compared with the literal "EDI", so this depends on what GetDispatchTypeText returns.
    ''' </summary>
    Protected Sub HandleReprocessJob()
        Dim listView As ListView = DirectCast(ContextMenuStripDispatchJobs.SourceControl, ListView)
        If ToolStripMenuItemReprocessJob.Text.Contains("Restart") Then
            DACommon.StatusMessages.UpdateStatusMessage(GetDispatchSysFromListView(listView), _
                                                        AvailableStatusTypes.NotProcessed, _
                                                        DACommon.StatusMessages.NotProcessed, True, 0)
        Else
            CommonData.DataAccess.ReprintJob(GetDispatchSysFromListView(listView), 0, False)
        End If

        If DispatchQueue IsNot Nothing Then
            Dim dispatchType = GetDispatchTypeTextFromListView(listView)
            ' EDI jobs get one scan with the second flag True; other jobs get two scans, first
            ' with False and then with True.
            If dispatchType = "EDI" Then
                DispatchQueue.CheckDBForJobs(True, True, Nothing)
            Else
                DispatchQueue.CheckDBForJobs(True, False, Nothing)
                DispatchQueue.CheckDBForJobs(True, True, Nothing)
            End If
        End If
    End Sub

#End Region 'Context Menu

    ''' <summary>
    ''' Nothing is read back from this call; the list views change only when the callback methods
    ''' run.
    ''' </summary>
    Private Sub ButtonCheckQueue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCheckQueue.Click
        Try
            If DispatchQueue IsNot Nothing Then
                DispatchQueue.RefreshQueueFromDB()
            End If
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Callback that shows the last queue check time on the status strip; it moves to the UI thread
    ''' like the other callbacks do.
    ''' </summary>
    Public Sub SetLastQueueCheckDate(ByVal CheckDate As Date) Implements DispatchQueueService.IDispatchJobsServiceCallback.SetLastQueueCheckDate
        If Me.IsDisposed Then Exit Sub
        If Me.IsHandleCreated AndAlso Me.InvokeRequired Then
            BeginInvoke(New OneParamSub(AddressOf SetLastQueueCheckDate), CheckDate)
            Exit Sub
        End If

        Try
            ssDispatchQueue.SetStatus(CheckDate.ToString)
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Moves a job from the waiting list into the single current-job row. If the job is Nothing or
    ''' the service is not running, that row is cleared instead.
    ''' </summary>
    Protected Overridable Sub UpdateCurrentlyProcessedJobInternal(ByVal DispatchJobObj As DispatchQueueService.DispatchJob)
        If DispatchJobObj Is Nothing OrElse CommonData.Controller.Status <> ServiceProcess.ServiceControllerStatus.Running Then
            Me.ListViewCurrentlyProcessJob.Items.Clear()
            Exit Sub
        End If

        RemoveUnprocessedJob(DispatchJobObj)

        Dim item As ListViewItem
        If Me.ListViewCurrentlyProcessJob.Items.Count = 0 Then
            item = New ListViewItem()
        Else
            item = Me.ListViewCurrentlyProcessJob.Items(0)
        End If

        ' A new ListViewItem has only its text sub-item, so blank cells are added before indexes 1
        ' to 8 are written below.
        If item.SubItems.Count = 1 Then item.SubItems.AddRange(GenerateStringArray())

        ' If the current row already holds this job's Sys, it is removed here, and the Count = 0
        ' check at the end adds it back with the new values; a row for a different job is
        ' overwritten in place.
        RemoveDispatchJobItem(DispatchJobObj)

        item.Tag = DispatchJobObj.DispatchQueueSys
        item.Text = DispatchJobObj.DispatchQueueSys.ToString
        item.Tag = DispatchJobObj.DispatchQueueSys

        item.SubItems(1).Text = CommonDataAccess.GetDispatchTypeText(CInt(DispatchJobObj.DispatchType))
        item.SubItems(2).Text = GetStatusText(DispatchJobObj.Status, DispatchJobObj.DispatchType)
        item.SubItems(3).Text = DispatchJobObj.DateTimeInserted.ToString
        item.SubItems(4).Text = ""
        item.SubItems(5).Text = DispatchJobObj.EmailOptions.ToAddress
        item.SubItems(6).Text = DispatchJobObj.EmailOptions.Subject
        item.SubItems(7).Text = DispatchJobObj.EmailOptions.Message
        item.SubItems(8).Text = DispatchJobObj.StatusMessage

        If Me.ListViewCurrentlyProcessJob.Items.Count = 0 Then Me.ListViewCurrentlyProcessJob.Items.Add(item)
    End Sub

    ''' <summary>
    ''' Declared as str(8), the array has indexes 0 to 8; the loop fills indexes 0 to 7 with empty
    ''' strings.
    ''' </summary>
    Protected Overridable Function GenerateStringArray() As String()
        Dim str(8) As String
        For i As Integer = 0 To 7
            str(i) = ""
        Next
        Return str
    End Function

    ''' <summary>
    ''' Callback entry point: it moves to the UI thread, then passes the work to the overridable
    ''' internal method, showing any error.
    ''' </summary>
    Public Sub UpdateCurrentlyProcessedJob(ByVal DispatchJobObj As DispatchQueueService.DispatchJob) Implements DispatchQueueService.IDispatchJobsServiceCallback.UpdateCurrentlyProcessedJob
        If Not Me.IsDisposed AndAlso Me.IsHandleCreated AndAlso Me.InvokeRequired Then
            BeginInvoke(New OneParamSub(AddressOf UpdateCurrentlyProcessedJob), DispatchJobObj)
            Exit Sub
        End If

        Try
            UpdateCurrentlyProcessedJobInternal(DispatchJobObj)
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Ignored while a search is already running. The search group box stays disabled and the
    ''' processed list stays empty until RunWorkerCompleted rebuilds it.
    ''' </summary>
    Private Sub ButtonRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRefresh.Click
        Try
            If BackgroundWorkerRefreshJobs.IsBusy Then Exit Sub

            GroupBoxSearch.Enabled = False

            Me.ListViewProcessedJobs.Items.Clear()
            BackgroundWorkerRefreshJobs.RunWorkerAsync()
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The filters exclude Show Errored both ways: ticking any other filter unticks Errored, and
    ''' ticking Errored unticks Completed, Assigned, In Process and Unprocessed, but leaves
    ''' Cancelled as it is.
    ''' </summary>
    Private Sub CheckBoxShowAssigned_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxShowAssigned.CheckedChanged
        Try
            If Me.CheckBoxShowAssigned.Checked Then Me.CheckBoxShowErrored.Checked = False
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    Private Sub CheckBoxShowCancelled_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxShowCancelled.CheckedChanged
        Try
            If Me.CheckBoxShowCancelled.Checked Then Me.CheckBoxShowErrored.Checked = False
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    Private Sub CheckBoxShowCompleted_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxShowCompleted.CheckedChanged
        Try
            If Me.CheckBoxShowCompleted.Checked Then Me.CheckBoxShowErrored.Checked = False
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only a tick clears the other filters; unticking Errored leaves them unchanged.
    ''' </summary>
    Private Sub CheckBoxShowErrored_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxShowErrored.CheckedChanged
        Try
            If Me.CheckBoxShowErrored.Checked Then
                Me.CheckBoxShowCompleted.Checked = False
                Me.CheckBoxShowAssigned.Checked = False
                Me.CheckBoxShowInProcess.Checked = False
                Me.CheckBoxShowUnprocessed.Checked = False
            End If
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Also called from InitWCF. If DispatchQueue returns Nothing because the controller is not
    ''' running, the resulting exception is only logged and Check Queue stays in its previous state.
    ''' </summary>
    Public Overridable Sub ServiceStarted() Implements IHandleService.ServiceStarted
        Try
            DispatchQueue.GetLastCheckForJobsDate()
            DispatchQueue.RegisterCallback()
            DispatchQueue.GetDispatchQueue()
            ButtonCheckQueue.Enabled = True
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Clears only the live lists; the processed list comes from a database search and is kept.
    ''' </summary>
    Public Overridable Sub ServiceStopped() Implements IHandleService.ServiceStopped
        Try
            ButtonCheckQueue.Enabled = False
            Me.ListViewCurrentlyProcessJob.Items.Clear()
            Me.ListViewUnprocessedJobs.Items.Clear()
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only updates the service text on the status strip; the start and stop handling is done by
    ''' the two methods above.
    ''' </summary>
    Public Sub ServiceStatusChanged(ByVal state As String) Implements IHandleService.ServiceStatusChanged
        Try
            ssDispatchQueue.SetService(state)
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on a worker thread, so each control value is read by Invoke with a delegate bound to
    ''' the property getter (get_Checked, get_Value); e.g. CheckBoxShowCompleted.Invoke returns
    ''' Checked from the UI thread. GetTcpLatencyLimit, GetApplicationFlag, GetPrintingEnabled and
    ''' GetEDIEnabled run on the worker thread, so overrides of them must not touch controls.
    ''' </summary>
    Private Sub BackgroundWorkerRefreshJobs_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorkerRefreshJobs.DoWork
        If GetMaintenanceMode() Then Exit Sub
        e.Result = CommonData.DataAccess.GetDispatchQueueStatus(0, _
                                                            GetTcpLatencyLimit, _
                                                            CommonData.DataAccess.Settings.DispatchServerSys, _
                                                            False, _
                                                            Me.CheckBoxShowCompleted.Invoke(System.Delegate.CreateDelegate(GetType(BooleanPropertyValue), CheckBoxShowCompleted, "get_Checked")), _
                                                            Me.CheckBoxShowErrored.Invoke(System.Delegate.CreateDelegate(GetType(BooleanPropertyValue), CheckBoxShowErrored, "get_Checked")), _
                                                            Me.CheckBoxShowUnprocessed.Invoke(System.Delegate.CreateDelegate(GetType(BooleanPropertyValue), CheckBoxShowUnprocessed, "get_Checked")), _
                                                            Me.CheckBoxShowAssigned.Invoke(System.Delegate.CreateDelegate(GetType(BooleanPropertyValue), CheckBoxShowAssigned, "get_Checked")), _
                                                            Me.CheckBoxShowInProcess.Invoke(System.Delegate.CreateDelegate(GetType(BooleanPropertyValue), CheckBoxShowInProcess, "get_Checked")), _
                                                            Me.CheckBoxShowCancelled.Invoke(System.Delegate.CreateDelegate(GetType(BooleanPropertyValue), CheckBoxShowCancelled, "get_Checked")), _
                                                            Me.DateTimePickerFromDate.Invoke(System.Delegate.CreateDelegate(GetType(DateTimePropertyValue), DateTimePickerFromDate, "get_Value")), _
                                                            Me.DateTimePickerToDate.Invoke(System.Delegate.CreateDelegate(GetType(DateTimePropertyValue), DateTimePickerToDate, "get_Value")), _
                                                            GetApplicationFlag, _
                                                            CInt(Me.Invoke(New Int32PropertyValue(AddressOf GetDispatchType))), _
                                                            GetPrintingEnabled(), _
                                                            CommonData.DataAccess.Settings.SMTPEnabled, _
                                                            GetEDIEnabled, Nothing)
    End Sub

    ''' <summary>
    ''' Re-enables the search box and reports any worker error. It then rebuilds the processed list
    ''' with one row per row of the first result table, and finally clicks Check Queue so the live
    ''' queue is refreshed as well.
    ''' </summary>
    Private Sub BackgroundWorkerRefreshJobs_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorkerRefreshJobs.RunWorkerCompleted
        If Me.IsDisposed Then Exit Sub
        If e.Cancelled OrElse Not Me.IsHandleCreated Then Exit Sub
        If Me.InvokeRequired Then
            BeginInvoke(New TwoParamsSub(AddressOf BackgroundWorkerRefreshJobs_RunWorkerCompleted), sender, e)
            Exit Sub
        End If

        Me.UseWaitCursor = False
        GroupBoxSearch.Enabled = True
        If e.Error IsNot Nothing Then
            AdvMessageBoxExt.Show(e.Error)
            Exit Sub
        End If

        Try
            ' SetListViewColumns calls Clear, so this also removes any rows left over from an
            ' earlier search.
            SetListViewColumns(ListViewProcessedJobs)

            If e.Result IsNot Nothing Then
                Dim ds As System.Data.DataSet = DirectCast(e.Result, System.Data.DataSet)
                For Each row As DataRow In ds.Tables(0).Rows
                    GetListViewItemFromDataRow(row, ListViewProcessedJobs)
                Next
            End If

            ' PerformClick does nothing while the button is disabled, as it is after
            ' ServiceStopped.
            ButtonCheckQueue.PerformClick()
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Asks for the full queue only while a job is shown as current and nothing is waiting, e.g.
    ''' one job in progress and zero unprocessed.
    ''' </summary>
    Private Sub TimerProcessingJobs_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerProcessingJobs.Tick
        Try
            If Me.ListViewCurrentlyProcessJob.Items.Count > 0 AndAlso _
                Me.ListViewUnprocessedJobs.Items.Count = 0 AndAlso DispatchQueue IsNot Nothing Then
                DispatchQueue.GetDispatchQueue()
            End If
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Skipped until data access and its settings exist and FirstRun is False.
    ''' </summary>
    Private Sub TimerRegisterCallback_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerRegisterCallback.Tick
        Try
            If CommonData.DataAccess IsNot Nothing AndAlso CommonData.DataAccess.Settings IsNot Nothing AndAlso Not CommonData.DataAccess.Settings.FirstRun Then
                ' Reading the property re-creates the service client when it is needed
                If Me.DispatchQueue IsNot Nothing Then
                End If
            End If
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the help topic for this screen; btnHelp2 opens the processed-jobs section of the same
    ''' page.
    ''' </summary>
    Protected Overridable Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        Try
            CommonData.CustomActions.OpenHelp("emailing.htm")
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    Protected Overridable Sub btnHelp2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp2.Click
        Try
            CommonData.CustomActions.OpenHelp("emailing.htm#processed")
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

#End Region 'Event Handlers

#Region "Helpers"

    ''' <summary>
    ''' Callback that appends jobs to the waiting list without clearing it first; only Assigned and
    ''' NotProcessed jobs are added.
    ''' </summary>
    Public Sub AddDispatchJobItems(ByVal DispatchJobObjArr() As DispatchQueueService.DispatchJob) Implements DispatchQueueService.IDispatchJobsServiceCallback.AddDispatchJobItems
        Try
            If Me.InvokeRequired Then
                ' The array is wrapped in an Object array so BeginInvoke passes it as one argument
                ' instead of spreading its elements across separate parameters.
                BeginInvoke(New OneParamSub(AddressOf AddDispatchJobItems), New Object() {DispatchJobObjArr})
                Exit Sub
            End If
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try

        Try
            If DispatchJobObjArr Is Nothing Then Exit Sub
            ' ResumeLayout is in the Finally block so layout always resumes, even if adding a row
            ' throws.
            Me.ListViewUnprocessedJobs.SuspendLayout()

            For i As Integer = 0 To DispatchJobObjArr.Length - 1
                If DispatchJobObjArr(i).Status = AvailableStatusTypes.Assigned OrElse _
                    DispatchJobObjArr(i).Status = AvailableStatusTypes.NotProcessed Then GetListViewItemFromDispatchJob(DispatchJobObjArr(i), Me.ListViewUnprocessedJobs)
            Next
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        Finally
            Me.ListViewUnprocessedJobs.ResumeLayout()
        End Try
    End Sub

    ''' <summary>
    ''' Callback that removes the job from the current row when the Sys matches and also from the
    ''' waiting list; Tag is compared as Object by late-bound equality.
    ''' </summary>
    Public Sub RemoveDispatchJobItem(ByVal DispatchJobObj As DispatchQueueService.DispatchJob) Implements DispatchQueueService.IDispatchJobsServiceCallback.RemoveDispatchJobItem
        If Not Me.IsDisposed AndAlso Me.IsHandleCreated AndAlso Me.InvokeRequired Then
            BeginInvoke(New OneParamSub(AddressOf RemoveDispatchJobItem), DispatchJobObj)
            Exit Sub
        End If

        Try
            If ListViewCurrentlyProcessJob.Items.Count <> 0 Then
                Dim Item As ListViewItem = Me.ListViewCurrentlyProcessJob.Items(0)
                If Item.Tag = DispatchJobObj.DispatchQueueSys Then Me.ListViewCurrentlyProcessJob.Items.Remove(Item)
            End If

            RemoveUnprocessedJob(DispatchJobObj)
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Removes only the first match and exits at once, which also avoids changing the collection
    ''' while For Each is still enumerating it.
    ''' </summary>
    Protected Sub RemoveUnprocessedJob(ByVal dispatchJobObj As DispatchQueueService.DispatchJob)
        For Each item As ListViewItem In Me.ListViewUnprocessedJobs.Items
            If item.Tag = dispatchJobObj.DispatchQueueSys Then
                Me.ListViewUnprocessedJobs.Items.Remove(item)
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Part of the same exclusion rule with Show Errored as the other filter checkboxes.
    ''' </summary>
    Private Sub CheckBoxShowUnprocessed_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxShowUnprocessed.CheckedChanged
        Try
            If Me.CheckBoxShowUnprocessed.Checked Then Me.CheckBoxShowErrored.Checked = False
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

#End Region 'Helpers
End Class
