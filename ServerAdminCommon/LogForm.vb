' Shows the log headers and log lines for one log type and date range, and lets the user clear a
' type's log, export it to CSV and switch logging for that type on or off.
' Settings_DBSettingsChanged refills the type combo, sets isReady and posts InternalRefresh.
' InternalRefresh copies the picker and combo values into fields and starts bWorker. DoWork loads
' the headers into cachedLogHeader and each header's lines into cachedLogLines, keyed by
' LogHeaderSys. RunWorkerCompleted builds one tree row per header, tvLog_BeforeExpand fills in a
' header's child rows from the cache, and the export reads the same cache.
Imports System.Data.SqlClient
Imports DACommon
Imports GlobalLibrary.Global
Imports System.IO
Imports System.ComponentModel
Imports HelperLibrary
Imports System.Text

Partial Public Class LogForm

    ''' <summary>
    ''' Stays False until Settings_DBSettingsChanged has refilled the combo, so the combo and
    ''' date-picker events that reach btnRefresh_Click do nothing while OnLoadForm is setting the
    ''' pickers.
    ''' </summary>
    Protected isReady As Boolean = False

    ''' <summary>
    ''' There is one worker for all refreshes: InternalRefresh returns at once while it is busy, so
    ''' a request made during a running fetch is dropped, not queued.
    ''' </summary>
    Protected WithEvents bWorker As New BackgroundWorker

    ''' <summary>
    ''' Holds the lines DataSet of one log header and derives its item counts from the first table;
    ''' ToString supplies the summary text shown in that header's row.
    ''' </summary>
    Public Class LogLineData
        Private linesData As DataSet
        ''' <summary>
        ''' The value -1 means "not yet counted". The Lines setter counts right away, so only the
        ''' parameterless constructor leaves this at -1 until FailedCount is first read.
        ''' </summary>
        Private failedItemsCount As Integer = -1

        ''' <summary>
        ''' Leaves Lines as Nothing; the first read of FailedCount then counts and stores 0.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(ByVal dsLines As DataSet)
            ' Assigns through the property, not the field, so the setter counts failures
            ' immediately.
            Me.Lines = dsLines
        End Sub

        ''' <summary>
        ''' Lines are set automatically calculate FailedCount.
        ''' </summary>
        ''' <value>DataSet object that contains a table of log lines</value>
        ''' <returns>A DataSet object that contains a table of log lines</returns>
        Public Property Lines() As DataSet
            Get
                Return Me.linesData
            End Get

            Set(ByVal value As DataSet)
                Me.linesData = value
                ' Recounts on every assignment, so FailedCount always matches the DataSet that was
                ' stored last.
                CalcFailedCount()
            End Set
        End Property

        Protected Sub CalcFailedCount()
            ' Resetting to 0 before the check means a Nothing DataSet, or one with no tables,
            ' stores 0 and not -1, so later reads do not count again.
            failedItemsCount = 0
            If Me.Lines IsNot Nothing AndAlso Me.Lines.Tables.Count > 0 Then
                ' Only the first table is examined. Field(Of Integer) cannot return a DBNull, so
                ' every row must hold a value in LogStatusTypeSys.
                For Each r As DataRow In Me.Lines.Tables(0).Rows
                    ' A status value of 3 is what this class counts as a failure, the same test
                    ' RunWorkerCompleted and tvLog_BeforeExpand use to colour rows.
                    If r.Field(Of Integer)("LogStatusTypeSys") = 3 Then
                        failedItemsCount += 1
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Number of unsuccessful items in the current log.
        ''' </summary>
        ''' <value></value>
        ''' <returns>Integer value that represents number of unsuccessful items
        ''' in the current log.</returns>
        Public ReadOnly Property FailedCount() As Integer
            Get
                ' Counts lazily only when the field still holds the -1 set at construction.
                If failedItemsCount < 0 Then
                    CalcFailedCount()
                End If
                Return failedItemsCount
            End Get
        End Property

        ''' <summary>
        ''' Total number of items (lines) in the current log
        ''' </summary>
        ''' <value></value>
        ''' <returns>Integer value that represents total number of items (lines) in a log.</returns>
        Public ReadOnly Property TotalCount() As Integer
            Get
                ' The row count of the first table; with no DataSet or no tables the total is 0
                ' instead of an exception.
                If Me.Lines IsNot Nothing AndAlso Me.Lines.Tables.Count > 0 Then
                    Return Me.Lines.Tables(0).Rows.Count
                End If
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Number of successful items in the current log.  Success is defined
        ''' by taking TotalCount and substracting Failed Items.
        ''' </summary>
        ''' <value></value>
        ''' <returns>Integer value that represents number of successful items in the current log.</returns>
        Public ReadOnly Property SuccessfulCount() As Integer
            Get
                If Me.Lines IsNot Nothing AndAlso Me.Lines.Tables.Count > 0 Then
                    ' Derived by subtraction, not by counting. For example, 4 rows with one row at
                    ' status 3 gives 4 - 1 = 3 successful.
                    Return Me.Lines.Tables(0).Rows.Count - Me.FailedCount
                End If
                Return 0
            End Get
        End Property


        ''' <summary>
        ''' Generates item count strings. Example "4 item(s), 1 error, 3 successful"
        ''' </summary>
        ''' <returns>item count strings.</returns>
        Public Overrides Function ToString() As String
            ' This text becomes the third column of a header row in RunWorkerCompleted, the same
            ' column where line rows show their type name.
            Return String.Format("{0} item(s), {1} error, {2} successful", Me.TotalCount, Me.FailedCount, Me.SuccessfulCount)
        End Function
    End Class

    ''' <summary>
    ''' Line data per header, keyed by LogHeaderSys. It is filled with BinaryAdd on the worker
    ''' thread and looked up with BinarySearch on the UI thread during completion, expansion and
    ''' export. LogForm_Load turns on its locking with a 30000 ms timeout because both threads touch
    ''' it.
    ''' </summary>
    Protected cachedLogLines As New MapArrayListSlim(Of Integer, LogLineData)
    ''' <summary>
    ''' The header DataSet from the most recent fetch. It is declared As Object, so the Tables(0)
    ''' calls on it below are resolved at run time.
    ''' </summary>
    Protected cachedLogHeader As Object
    ''' <summary>
    ''' This field and the next two are written on the UI thread by InternalRefresh before
    ''' RunWorkerAsync, then read by DoWork, so the worker never has to read the controls.
    ''' </summary>
    Protected selectedFromDate As Date
    Protected selectedToDate As Date
    Protected selectedHeaderTypeSys As Integer

    ''' <summary>
    ''' Selected LogHeaderTypeSys of control
    ''' </summary>
    ''' <value>LogHeaderTypeSys of control</value>
    ''' <returns>LogHeaderTypeSys of control</returns>
    ''' <remarks>Use it outside the form</remarks>
    Public SelectedLogHeaderTypeSys As Integer = 0

    ''' <summary>
    ''' Shadows the base property so that turning the wait state on also sets Me.Cursor, and the
    ''' cursor changes at once. Because it shadows rather than overrides, calls made through a base
    ''' Form reference skip the Cursor change.
    ''' </summary>
    Public Shadows Property UseWaitCursor() As Boolean
        Get
            Return MyBase.UseWaitCursor
        End Get
        Set(ByVal value As Boolean)
            MyBase.UseWaitCursor = value
            If value Then
                Me.Cursor = Cursors.WaitCursor
            Else
                Me.Cursor = Cursors.Default
            End If
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
        ' Sets the combo's DrawMode to Normal right after InitializeComponent.
        cbLogHeaderType.DrawMode = DrawMode.Normal
    End Sub

    ''' <summary>
    ''' Removes the handler added in LogForm_Load, so the shared settings object stops raising
    ''' DBSettingsChanged into a disposed form.
    ''' </summary>
    Private Sub LogForm_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Try
            RemoveHandler CommonData.DataAccess.Settings.DBSettingsChanged, AddressOf Settings_DBSettingsChanged
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    Private Sub LogForm_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            ' When the application was started with OpenDBLog, closing this form ends the whole
            ' process.
            If ApplicationStarter.OpenDBLog Then
                Environment.Exit(0)
            End If
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    Private Sub LogForm_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Saves the span between the pickers as whole days. With the values OnLoadForm sets,
            ' the span is LogInterval days plus 23:59:59, and Floor gives back exactly
            ' LogInterval, so an untouched form saves the same interval it loaded.
            CommonData.DataAccess.Settings.LogInterval = CInt(Math.Abs(Math.Floor(dtpTo.Value.Subtract(dtpFrom.Value).TotalDays)))
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Prepares the form but fetches no data; the first load happens when OnLoadForm runs
    ''' Settings_DBSettingsChanged.
    ''' </summary>
    Private Sub LogForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' The designer raises Load too, and there the settings objects used below must not be
            ' touched.
            If DesignMode Then Exit Sub

            CommonData.SetDefaultFonts(Me)

            SetCheckBoxText() 'set the text of chkEnableLogType

            AddHandler CommonData.DataAccess.Settings.DBSettingsChanged, AddressOf Settings_DBSettingsChanged

            ' Locking is needed because DoWork writes this list on a pool thread while the UI
            ' thread may search it.
            cachedLogLines.LockEnabled = True
            cachedLogLines.MillisecondsTimeout = 30000

            Me.Text = CommonData.GenerateWindowTitle(ServerForm.ActiveLog, Nothing, Nothing)
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Public entry point that sets the default range and starts the first load. Setting the
    ''' pickers raises ValueChanged, but isReady is still False, so no refresh starts until the call
    ''' at the end.
    ''' </summary>
    Public Sub OnLoadForm()
        Try
            UseWaitCursor = True

            ' To is the last second of today and From is midnight LogInterval days ago; with
            ' LogInterval = 7 the range covers the past seven days plus all of today.
            dtpTo.Value = DateTime.Today.AddDays(1).AddSeconds(-1)
            dtpFrom.Value = Date.Today.AddDays(-1 * CommonData.DataAccess.Settings.LogInterval)

            Icon = My.Resources.WriteNoteAlt
            ' Images are added in a fixed order: index 0 is used for header rows and index 1 for
            ' line rows, so swapping these two lines swaps the icons.
            ilSmall.Images.Add(My.Resources.WriteNoteAlt16)
            ilSmall.Images.Add(My.Resources.Doc16)

            ' Called directly to fill the combo, restore the selection, set isReady and queue the
            ' first InternalRefresh.
            Settings_DBSettingsChanged(Me, EventArgs.Empty)
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        Finally
            UseWaitCursor = False
        End Try
    End Sub


    ''' <summary>
    ''' Fills the combo with every log type, showing LogHeaderTypeName and storing LogHeaderTypeSys
    ''' as each item's tag. If GetLogHeaderType returns Nothing, the combo stays empty and
    ''' SetCheckBoxText matches no type.
    ''' </summary>
    Public Overridable Sub LoadLogHeaderType()
        Dim ds As DataSet
        Dim selector As ArrayList(Of Item)

        selector = New ArrayList(Of Item)
        cbLogHeaderType.Items.Clear()

        ds = CommonData.DataAccess.GetLogHeaderType(selector, False)
        If ds IsNot Nothing Then
            cbLogHeaderType.Fill(ds.Tables(0), "LogHeaderTypeName", "LogHeaderTypeSys", String.Empty, String.Empty)
        End If
        SetCheckBoxText()
    End Sub

    Private Sub btnClearLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearLog.Click
        Try
            Dim selector As New ArrayList(Of Item)
            Dim intLogHeaderType As Integer
            ' The first check shows an error when nothing is selected; the next two quietly skip
            ' an item that is not an Item or has a tag that is not positive.
            If cbLogHeaderType.SelectedItemTag Is Nothing Then
                MessageBox.Show("Please select Log Type first.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            If cbLogHeaderType.SelectedItem Is Nothing Then Exit Sub
            intLogHeaderType = CInt(CType(cbLogHeaderType.SelectedItem, Item).Tag)
            If intLogHeaderType <= 0 Then Exit Sub


            Me.UseWaitCursor = True
            ' The selector passed to DeleteLog holds only LogHeaderTypeSys, not the dates chosen
            ' in the pickers.
            selector.Add(New Item("LogHeaderTypeSys", intLogHeaderType))
            CommonData.DataAccess.DeleteLog(selector)
            ' Reloads the list for the same type and range so rows that were removed disappear.
            InternalRefresh()
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        Finally
            Me.UseWaitCursor = False
        End Try
    End Sub

    Private Sub copyErrorToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles copyErrorToolStripMenuItem.Click
        Try
            If tvLog.SelectedItems.Count <= 0 Then Exit Sub

            ' Column 4 is the Message cell. Its Tag holds the tooltip text stored when the row was
            ' built, not the shortened cell text.
            Dim strMessage As Object = tvLog.SelectedItems(0).SubItems(4).Tag


            Using f As New LargeMessageForm
                f.Message = strMessage.ToString
                f.MessageHeader = tvLog.SelectedItems(0).SubItems(1).Text + " Message"
                f.ShowDialog()
            End Using

        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    Private Sub cmsLog_Opening(ByVal sender As System.Object, ByVal e As CancelEventArgs) Handles cmsLog.Opening
        Try
            ' Cancelling here keeps the context menu from opening with no row selected, which the
            ' copy handlers depend on when they read SelectedItems(0).
            If tvLog.SelectedItems.Count <= 0 Then e.Cancel = True
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Supplies the "Enable " prefix that SetCheckBoxText and the CheckedChanged handler join with
    ''' the type name, giving captions such as "Enable Chat Log".
    ''' </summary>
    Private Function GetCheckBoxText(ByVal blnEnabled As Boolean) As String
        Return "Enable "
    End Function

    ''' <summary>
    ''' Handles both the button and a change of combo selection, and is also called by both date
    ''' pickers, so it is the single path from user input to a reload.
    ''' </summary>
    Private Sub btnRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRefresh.Click, cbLogHeaderType.SelectedIndexChanged
        Try
            If Not isReady Then Exit Sub
            If cbLogHeaderType.SelectedItemTag Is Nothing Then Exit Sub

            ' Enables the action controls only after a type is known to be selected.
            btnClearLog.Enabled = True
            btnRefresh.Enabled = True
            chkEnableLogType.Enabled = True
            ButtonExport.Enabled = True

            SetCheckBoxText()

            InternalRefresh()
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the type list while keeping the current choice. The selected tag is saved into
    ''' SelectedLogHeaderTypeSys, the combo and tree are cleared and refilled, and the saved tag is
    ''' selected again. On the first run the field still holds its starting value, 0 unless set from
    ''' outside.
    ''' </summary>
    Private Sub Settings_DBSettingsChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Initializing Log Header Types
            If cbLogHeaderType.Items.Count > 0 AndAlso cbLogHeaderType.SelectedItemTag IsNot Nothing Then
                SelectedLogHeaderTypeSys = CInt(cbLogHeaderType.SelectedItemTag)
            End If
            cbLogHeaderType.Items.Clear()

            tvLog.Items.Clear()

            LoadLogHeaderType()

            cbLogHeaderType.SelectedItemTag = SelectedLogHeaderTypeSys
            SetCheckBoxText()
            ' Set only after the combo is refilled and reselected, so the refresh handlers ignore
            ' the events raised while it is being rebuilt.
            isReady = True
            ' BeginInvoke queues InternalRefresh on the form's thread to run after this handler
            ' has returned.
            Me.BeginInvoke(New MethodInvoker(AddressOf InternalRefresh))
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Starts a background reload of the selected type and range. It returns without doing anything
    ''' while the worker is busy or when no type is selected.
    ''' </summary>
    Public Sub InternalRefresh()
        If bWorker.IsBusy Then Exit Sub

        If cbLogHeaderType.SelectedItemTag Is Nothing Then Exit Sub

        Me.UseWaitCursor = True
        selectedFromDate = dtpFrom.Value.Date
        ' The upper bound is midnight after To's day, so all of that day is included; for To at
        ' 23:59:59 today the value is midnight tomorrow.
        selectedToDate = dtpTo.Value.Date.AddDays(1)
        ' DirectCast needs the tag to be a boxed Integer, which holds for items filled from
        ' LogHeaderTypeSys.
        selectedHeaderTypeSys = DirectCast(cbLogHeaderType.SelectedItemTag, Integer)
        bWorker.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Runs on a pool thread and reads only the three snapshot fields. It stores its results in the
    ''' two cache fields for RunWorkerCompleted to render. A type that is not positive leaves both
    ''' caches as they were.
    ''' </summary>
    Private Sub bWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bWorker.DoWork
        Dim dsLines As DataSet
        Dim headerSelector As New ArrayList(Of Item)
        Dim lineSelector As New ArrayList(Of Item)

        If Me.selectedHeaderTypeSys <= 0 Then Exit Sub

        headerSelector.Add(New Item("LogHeaderTypeSys", Me.selectedHeaderTypeSys))
        headerSelector.Add(New Item("FromDate", Me.selectedFromDate))
        headerSelector.Add(New Item("ToDate", Me.selectedToDate))

        ' When this returns Nothing, the completion handler shows no header rows.
        Me.cachedLogHeader = CommonData.DataAccess.GetLogHeader(headerSelector, True)
        If Me.cachedLogHeader IsNot Nothing Then

            ' Cleared before refilling so searches by key cannot find lines from an earlier type
            ' or range.
            Me.cachedLogLines.Clear()

            ' Runs one GetLogLine query per header row, so 50 headers cost 51 calls in total,
            ' counting the header query.
            For Each r As DataRow In Me.cachedLogHeader.Tables(0).Rows

                ' One selector is reused for every header, so it is cleared first; the lines are
                ' bounded by the same dates as the headers.
                lineSelector.Clear()
                lineSelector.Add(New Item("LogHeaderSys", r.Field(Of Integer)("LogHeaderSys")))
                lineSelector.Add(New Item("FromDate", Me.selectedFromDate))
                lineSelector.Add(New Item("ToDate", Me.selectedToDate))

                dsLines = CommonData.DataAccess.GetLogLine(lineSelector, True)

                ' BinaryAdd keeps the list ordered by LogHeaderSys, which is what lets the
                ' BinarySearch calls in completion, expansion and export find entries.
                Me.cachedLogLines.BinaryAdd(New MapItem(Of Integer, LogLineData)( _
                  r.Field(Of Integer)("LogHeaderSys"), New LogLineData(dsLines)))

            Next

        End If

    End Sub

    ''' <summary>
    ''' Builds the header rows from the caches. It stops when the form is disposed or has no handle.
    ''' When it is called off the UI thread, it posts itself back with the same arguments.
    ''' </summary>
    Private Sub bWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bWorker.RunWorkerCompleted
        Try
            If Me.IsDisposed OrElse e.Cancelled OrElse Not Me.IsHandleCreated Then Exit Sub
            If Me.InvokeRequired Then
                Me.BeginInvoke(New System.ComponentModel.RunWorkerCompletedEventHandler(AddressOf bWorker_RunWorkerCompleted), New Object() {sender, e})
            Else
                Dim blnFailedRecord As Boolean
                Dim i As Integer
                Dim listItem As TreeListViewItem
                Dim strAddDetails As String
                Dim strAddMessage As String

                ' Cleared before the error check, so a failed fetch leaves an empty list and not
                ' stale rows.
                tvLog.Items.Clear()

                ' e.Error holds any exception thrown in DoWork; it is shown and the cached data is
                ' not drawn.
                If e.Error IsNot Nothing Then
                    UseWaitCursor = False
                    AdvMessageBoxExt.Show(e.Error)
                    Exit Sub
                End If

                If Me.cachedLogHeader IsNot Nothing Then
                    tvLog.SuspendLayout()
                    For Each r As DataRow In Me.cachedLogHeader.Tables(0).Rows
                        If r.Field(Of Integer)("LogStatusTypeSys") = 3 Then
                            blnFailedRecord = True
                        Else
                            blnFailedRecord = False
                        End If

                        ' A negative result is treated as "no cached lines" for this header.
                        i = Me.cachedLogLines.BinarySearch(r.Field(Of Integer)("LogHeaderSys"))


                        ' Image index 0 is the header icon added in OnLoadForm.
                        listItem = New TreeListViewItem(r.Field(Of Date)("Runtime").ToString, 0)
                        listItem.SubItems.Add(r.Field(Of String)("LogHeaderName"))
                        ' LogHeaderSys is stored as the row's Tag; tvLog_BeforeExpand and the
                        ' export use it to search cachedLogLines.
                        listItem.Tag = r.Field(Of Integer)("LogHeaderSys")
                        If i >= 0 Then
                            listItem.SubItems.Add(Me.cachedLogLines(i).Value.ToString)  'details
                        End If
                        listItem.SubItems.Add(r.Field(Of String)("LogStatusTypeName"))

                        ' The tooltip keeps the message as returned by FixStringCrLf with True,
                        ' and the visible cell is derived from that tooltip with False.
                        listItem.ToolTipText = DispatchQueueUC.FixStringCrLf(r.Field(Of String)("Message"), True)
                        listItem.SubItems.Add(DispatchQueueUC.FixStringCrLf(listItem.ToolTipText, False))
                        ' The copy-message menu item reads this Tag to show the full text.
                        listItem.SubItems(listItem.SubItems.Count - 1).Tag = listItem.ToolTipText

                        listItem.SubItems.Add(DispatchQueueUC.FixStringCrLf(r.Field(Of String)("Details"), False))
                        ' The Details cell keeps in its Tag the text with the True option for the
                        ' copy-details menu item.
                        listItem.SubItems(listItem.SubItems.Count - 1).Tag = DispatchQueueUC.FixStringCrLf(r.Field(Of String)("Details"), True)

                        ' A "Loading" placeholder child is added only when the header has at least
                        ' one line, which gives the row an expander. tvLog_BeforeExpand looks for
                        ' this exact text, so the two strings must stay the same.
                        If i >= 0 AndAlso Me.cachedLogLines(i).Value.TotalCount > 0 Then
                            listItem.Items.Add("Loading")
                        End If

                        ' Colour is set per cell because each ListViewSubItem has its own
                        ' BackColor.
                        For Each s As ListViewItem.ListViewSubItem In listItem.SubItems
                            If blnFailedRecord Then
                                s.BackColor = GlobalLibrary.Global.LogHeaderErrorColor
                            Else
                                s.BackColor = GlobalLibrary.Global.LogHeaderColor
                            End If
                        Next
                        tvLog.Items.Add(listItem)

                        i += 1
                    Next
                    tvLog.ResumeLayout()
                End If

                ' The wait cursor set by InternalRefresh is cleared here on the success path and
                ' at the e.Error exit above.
                UseWaitCursor = False
            End If
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Creates a header's child rows from cachedLogLines the first time it is expanded, with no
    ''' database call. After the placeholder is replaced, the condition below is false and later
    ''' expansions reuse the rows already built.
    ''' </summary>
    Private Sub tvLog_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeListViewCancelEventArgs) Handles tvLog.BeforeExpand
        Try
            Dim blnFailedRecord As Boolean
            Dim i As Integer
            Dim ds As DataSet = Nothing
            Dim listItem As TreeListViewItem

            If e.Item.Items.Count = 1 AndAlso e.Item.Items(0).Text = "Loading" Then
                ' The placeholder is removed before the lookup, so a header whose lines are
                ' missing from the cache simply expands to nothing.
                e.Item.Items.Clear()

                i = Me.cachedLogLines.BinarySearch(Convert.ToInt32(CType(e.Item, ListViewItem).Tag))
                If i >= 0 Then ds = Me.cachedLogLines(i).Value.Lines

                If ds IsNot Nothing Then
                    tvLog.SuspendLayout()
                    ' Assumes a non-Nothing lines DataSet has at least one table.
                    For Each r As DataRow In ds.Tables(0).Rows
                        If r.Field(Of Integer)("LogStatusTypeSys") = 3 Then
                            blnFailedRecord = True
                        Else
                            blnFailedRecord = False
                        End If

                        ' Image index 1 is the line icon added in OnLoadForm.
                        listItem = New TreeListViewItem(r.Field(Of Date)("Runtime").ToString, 1)
                        listItem.SubItems.Add(r.Field(Of String)("LogLineName"))
                        ' When LogLineTypeSys is 1, the type column is left blank, but the cell is
                        ' still added so later columns keep their indexes.
                        If r.Field(Of Integer)("LogLineTypeSys") <> 1 Then
                            listItem.SubItems.Add(r.Field(Of String)("LogLineTypeName"))
                        Else
                            listItem.SubItems.Add(String.Empty)
                        End If
                        listItem.SubItems.Add(r.Field(Of String)("LogStatusTypeName"))

                        'add message subitems and set tooltip
                        listItem.ToolTipText = DispatchQueueUC.FixStringCrLf(r.Field(Of String)("Message"), True)
                        ' Builds the Message and Details cells the same way as header rows, so the
                        ' copy menu items read the same Tags at indexes 4 and 5.
                        listItem.SubItems.Add(DispatchQueueUC.FixStringCrLf(listItem.ToolTipText, False))
                        listItem.SubItems(listItem.SubItems.Count - 1).Tag = listItem.ToolTipText

                        listItem.SubItems.Add(DispatchQueueUC.FixStringCrLf(r.Field(Of String)("Details"), False))
                        listItem.SubItems(listItem.SubItems.Count - 1).Tag = DispatchQueueUC.FixStringCrLf(r.Field(Of String)("Details"), True)

                        If blnFailedRecord Then
                            For Each s As ListViewItem.ListViewSubItem In listItem.SubItems
                                s.BackColor = GlobalLibrary.Global.LogLineErrorColor
                            Next
                        Else
                            For Each s As ListViewItem.ListViewSubItem In listItem.SubItems
                                s.BackColor = GlobalLibrary.Global.LogLineColor
                            Next
                        End If

                        e.Item.Items.Add(listItem)
                    Next
                    tvLog.ResumeLayout()
                End If
            End If
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    '================================ EXPORT TO CSV ==================================

    Private Sub HandleControlsCSV(ByVal blnEnable As Boolean)
        'perform your UserControls Disabling here
        btnRefresh.Enabled = blnEnable
        cbLogHeaderType.Enabled = blnEnable
        dtpFrom.Enabled = blnEnable
        dtpTo.Enabled = blnEnable
        btnClearLog.Enabled = blnEnable
        ButtonExport.Enabled = blnEnable
    End Sub

    Private Sub WriteCSVHeader(ByVal Writer As TextWriter)
        ' Column order must match both ExportRowToCSV overloads: date, name, type, status,
        ' message, details.
        Writer.WriteLine("""Date"",""Name"",""Type"",""Status"",""Message"",""Details""")
    End Sub

    ''' <summary>
    ''' Writes the six cells of a tree row, each in double quotes with any embedded quote doubled; a
    ''' cell holding He said "hi" becomes "He said ""hi""". The row must have at least six subitems.
    ''' </summary>
    Private Sub ExportRowToCSV(ByVal Writer As TextWriter, ByVal Item As ListViewItem)
        'foreach column in listview do the following
        For i As Integer = 0 To 5
            'writer.write what is between the "" " " "
            Writer.Write(String.Format("""{0}""", Item.SubItems(i).Text.Replace("""", """""")))

            'if not at the end of columns add comma
            If i <> 5 Then Writer.Write(",")
        Next
        'if at end of columns add new line
        Writer.WriteLine()
    End Sub

    ''' <summary>
    ''' Writes a line row straight from its DataRow, so a header's lines are exported whether or not
    ''' it was ever expanded in the tree. Convert.ToString turns a DBNull into an empty string, and
    ''' Message and Details go out without the FixStringCrLf handling used on screen.
    ''' </summary>
    Private Sub ExportRowToCSV(ByVal Writer As TextWriter, ByVal Item As DataRow)
        Writer.Write(String.Format("""{0}""", Convert.ToString(Item.Item("Runtime")).Replace("""", """""")))
        Writer.Write(",")
        Writer.Write(String.Format("""{0}""", Convert.ToString(Item.Item("LogLineName")).Replace("""", """""")))
        Writer.Write(",")
        Writer.Write(String.Format("""{0}""", Convert.ToString(Item.Item("LogLineTypeName")).Replace("""", """""")))
        Writer.Write(",")
        Writer.Write(String.Format("""{0}""", Convert.ToString(Item.Item("LogStatusTypeName")).Replace("""", """""")))
        Writer.Write(",")
        Writer.Write(String.Format("""{0}""", Convert.ToString(Item.Item("Message")).Replace("""", """""")))
        Writer.Write(",")
        Writer.Write(String.Format("""{0}""", Convert.ToString(Item.Item("Details")).Replace("""", """""")))
        'Details
        Writer.WriteLine()
    End Sub

    ''' <summary>
    ''' Exports every top-level tree row, each followed by its cached lines. The rows come from what
    ''' is displayed and the lines from cachedLogLines.
    ''' </summary>
    Private Sub ButtonExport_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonExport.Click
        'open save dialog
        'create a stream (filestream) using savedialog path and name
        'create a writer (streamwriter) using stream and encoding type to write utf8
        'write csv header to file that is listed above
        'loop through all listviewitems
        'write each row to file in comma seperated value format
        Dim stream As Stream = Nothing
        Try
            Dim Records As DataSet
            If cbLogHeaderType.SelectedItemTag Is Nothing Then
                MessageBox.Show("Please select Log Type first.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            ' Checks the tree rather than the cache, so an export reflects the last completed
            ' refresh.
            If tvLog.ItemsCount = 0 Then
                MessageBox.Show("There is no log to export", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            ' The suggested name is built from the combo text and both picker values formatted as
            ' MMddyyyy.
            SaveFileDialogCSV.FileName = String.Format("Log of {0} from {1:MMddyyyy} to {2:MMddyyyy}", cbLogHeaderType.Text, dtpFrom.Value, dtpTo.Value)
            If SaveFileDialogCSV.ShowDialog = Windows.Forms.DialogResult.OK Then
                Me.UseWaitCursor = True
                stream = SaveFileDialogCSV.OpenFile 'throws InvalidOperationException if the filename is empty, contains only white spaces, or contains invalid chars
                ' Encoding.UTF8 makes the writer put a byte order mark at the start of the file.
                Dim writer As New StreamWriter(stream, Encoding.UTF8)
                WriteCSVHeader(writer)
                For i As Integer = 0 To tvLog.Items.Count - 1

                    ExportRowToCSV(writer, CType(tvLog.Items(i), ListViewItem))

                    Dim lineIndex As Integer
                    ' The header row's Tag is its LogHeaderSys, the same key used by BinaryAdd in
                    ' DoWork.
                    lineIndex = Me.cachedLogLines.BinarySearch(Convert.ToInt32(CType(tvLog.Items(i), ListViewItem).Tag))
                    If lineIndex >= 0 AndAlso Me.cachedLogLines(lineIndex).Value.Lines IsNot Nothing AndAlso Me.cachedLogLines(lineIndex).Value.Lines.Tables.Count > 0 Then

                        For Each dr As DataRow In Me.cachedLogLines(lineIndex).Value.Lines.Tables(0).Rows
                            ExportRowToCSV(writer, dr)
                        Next

                    End If
                Next
                ' The writer buffers output and is never disposed, so this Flush must run before
                ' Finally disposes the stream, or the end of the file is lost.
                writer.Flush()
                MessageBox.Show("File Saved Successfully", "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        Finally
            Me.UseWaitCursor = False
            ' Disposing the stream in Finally closes the file on both success and error; stream
            ' stays Nothing when the dialog was cancelled.
            If stream IsNot Nothing Then
                stream.Dispose()
            End If
        End Try
    End Sub
    '================================================================================        

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        Try
            ' Opens the help page at the anchor for the active-log section.
            CommonData.CustomActions.OpenHelp("log.htm#viewactivelog")
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Errors here are only logged, not shown, so the caller carries on even if the refresh fails.
    ''' </summary>
    Public Sub RefreshRegistryKeys()
        Try
            If CommonData.ServiceInfo IsNot Nothing Then
                CommonData.ServiceInfo.RefreshRegistryKeys()
            End If
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Determine Log Type from combobox and store whether its logging is enabled
    ''' </summary>
    Private Sub CheckBoxEnableLogType_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkEnableLogType.CheckedChanged
        ' Stores the checkbox state in the setting that matches the combo's display text, then
        ' refreshes the service's registry keys. A type whose text matches none of the branches
        ' stores nothing.
        Try
            If cbLogHeaderType.SelectedItemTag Is Nothing Then
                MessageBox.Show("Please select Log Type first.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            With chkEnableLogType
                ' The type is matched by its displayed name, so these strings must equal the
                ' LogHeaderTypeName values loaded into the combo.
                If cbLogHeaderType.Text = "Chat" Then
                    CommonData.DataAccess.Settings.LogChatEnabled = .Checked
                    .Text = GetCheckBoxText(CommonData.DataAccess.Settings.LogChatEnabled) & "Chat Log"
                ElseIf cbLogHeaderType.Text = "Schedule" Then
                    CommonData.DataAccess.Settings.LogScheduleEnabled = .Checked
                    .Text = GetCheckBoxText(CommonData.DataAccess.Settings.LogScheduleEnabled) & "Schedule Log"
                ElseIf cbLogHeaderType.Text = "EDI Site" Then
                    CommonData.DataAccess.Settings.LogEDISiteEnabled = .Checked
                    .Text = GetCheckBoxText(CommonData.DataAccess.Settings.LogEDISiteEnabled) & "EDI Site Log"
                ElseIf cbLogHeaderType.Text = "Security" Then
                    CommonData.DataAccess.Settings.LogSecurityEnabled = .Checked
                    .Text = GetCheckBoxText(CommonData.DataAccess.Settings.LogSecurityEnabled) & "Security Log"
                ElseIf cbLogHeaderType.Text = "AD Synchronization" Then
                    CommonData.DataAccess.Settings.LogADSynchronizationEnabled = .Checked
                    .Text = GetCheckBoxText(CommonData.DataAccess.Settings.LogADSynchronizationEnabled) & "AD Synchronization Log"
                ElseIf cbLogHeaderType.Text = "Print" Then
                    CommonData.DataAccess.Settings.LogPrintEnabled = .Checked
                    .Text = GetCheckBoxText(CommonData.DataAccess.Settings.LogPrintEnabled) & "Print Log"
                ElseIf cbLogHeaderType.Text = "Email" Then
                    CommonData.DataAccess.Settings.LogEmailEnabled = .Checked
                    .Text = GetCheckBoxText(CommonData.DataAccess.Settings.LogEmailEnabled) & "Email Log"
                ElseIf cbLogHeaderType.Text = "TAPI" Then
                    CommonData.DataAccess.Settings.LogTAPIEnabled = .Checked
                    .Text = GetCheckBoxText(CommonData.DataAccess.Settings.LogTAPIEnabled) & "TAPI Log"
                ElseIf cbLogHeaderType.Text = "Scheduled Import" Then
                    CommonData.DataAccess.Settings.LogContImportSiteEnabled = .Checked
                    .Text = GetCheckBoxText(CommonData.DataAccess.Settings.LogContImportSiteEnabled) & "Scheduled Import Log"
                ElseIf cbLogHeaderType.Text = "Real-Time Import" Then
                    CommonData.DataAccess.Settings.LogRealTimeImport = .Checked
                    .Text = GetCheckBoxText(CommonData.DataAccess.Settings.LogRealTimeImport) & "Real-Time Import Log"
                End If
            End With

            ' A nested Try makes a failed registry refresh only logged, after the setting has
            ' already been stored.
            Try
                If CommonData.ServiceInfo IsNot Nothing Then
                    CommonData.ServiceInfo.RefreshRegistryKeys()
                End If
            Catch ex As Exception
                DALogReport.WriteLine(ex)
            End Try
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Set the text of the checkbox
    ''' </summary>
    Protected Sub SetCheckBoxText()
        ' Copies the stored flag for the selected type into the checkbox and sets its caption. If
        ' the combo text matches no branch, the caption and check state are left unchanged.
        With CType(chkEnableLogType, CheckBox)
            If cbLogHeaderType.Text = "Chat" Then
                .Text = GetCheckBoxText(CommonData.DataAccess.Settings.LogChatEnabled) & "Chat Log"
                ' Setting Checked raises CheckedChanged when the value differs, and that handler
                ' writes the same value back and refreshes the registry keys.
                .Checked = CommonData.DataAccess.Settings.LogChatEnabled
            ElseIf cbLogHeaderType.Text = "Schedule" Then
                .Text = GetCheckBoxText(CommonData.DataAccess.Settings.LogScheduleEnabled) & "Schedule Log"
                .Checked = CommonData.DataAccess.Settings.LogScheduleEnabled
            ElseIf cbLogHeaderType.Text = "EDI Site" Then
                .Text = GetCheckBoxText(CommonData.DataAccess.Settings.LogEDISiteEnabled) & "EDI Site Log"
                .Checked = CommonData.DataAccess.Settings.LogEDISiteEnabled
            ElseIf cbLogHeaderType.Text = "Security" Then
                .Text = GetCheckBoxText(CommonData.DataAccess.Settings.LogSecurityEnabled) & "Security Log"
                .Checked = CommonData.DataAccess.Settings.LogSecurityEnabled
            ElseIf cbLogHeaderType.Text = "AD Synchronization" Then
                .Text = GetCheckBoxText(CommonData.DataAccess.Settings.LogADSynchronizationEnabled) & "AD Synchronization Log"
                .Checked = CommonData.DataAccess.Settings.LogADSynchronizationEnabled
            ElseIf cbLogHeaderType.Text = "Print" Then
                .Text = GetCheckBoxText(CommonData.DataAccess.Settings.LogPrintEnabled) & "Print Log"
                .Checked = CommonData.DataAccess.Settings.LogPrintEnabled
            ElseIf cbLogHeaderType.Text = "Email" Then
                .Text = GetCheckBoxText(CommonData.DataAccess.Settings.LogEmailEnabled) & "Email Log"
                .Checked = CommonData.DataAccess.Settings.LogEmailEnabled
            ElseIf cbLogHeaderType.Text = "TAPI" Then
                .Text = GetCheckBoxText(CommonData.DataAccess.Settings.LogTAPIEnabled) & "TAPI Log"
                .Checked = CommonData.DataAccess.Settings.LogTAPIEnabled
            ElseIf cbLogHeaderType.Text = "Scheduled Import" Then
                .Text = GetCheckBoxText(CommonData.DataAccess.Settings.LogContImportSiteEnabled) & "Scheduled Import Log"
                .Checked = CommonData.DataAccess.Settings.LogContImportSiteEnabled
            ElseIf cbLogHeaderType.Text = "Real-Time Import" Then
                .Text = GetCheckBoxText(CommonData.DataAccess.Settings.LogRealTimeImport) & "Real-Time Import Log"
                .Checked = CommonData.DataAccess.Settings.LogRealTimeImport
            End If
        End With
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click
        Try
            ' Close raises FormClosing, which saves LogInterval, and then FormClosed, which may
            ' end the process.
            Close()
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    Private Sub CopyDetailsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CopyDetailsToolStripMenuItem.Click
        Try
            If tvLog.SelectedItems.Count <= 0 Then Exit Sub

            ' Column 5 is the Details cell; its Tag holds the text set for this menu item when the
            ' row was built.
            Dim strMessage As Object = tvLog.SelectedItems(0).SubItems(5).Tag

            Using f As New LargeMessageForm
                f.Message = strMessage.ToString
                f.MessageHeader = tvLog.SelectedItems(0).SubItems(1).Text + " Details"
                f.ShowDialog()
            End Using
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    Private Sub dtpTo_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles dtpTo.ValueChanged
        Try
            ' A To earlier than From is moved back to From. That assignment raises ValueChanged
            ' again with equal values, so the second call reaches btnRefresh_Click and one refresh
            ' results.
            If dtpTo.Value < dtpFrom.Value Then
                dtpTo.Value = dtpFrom.Value
            Else
                btnRefresh_Click(sender, e)
            End If
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    Private Sub dtpFrom_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles dtpFrom.ValueChanged
        Try
            ' The same correction in the other direction keeps From no later than To, which also
            ' keeps the span saved in FormClosing from being negative.
            If dtpFrom.Value > dtpTo.Value Then
                dtpFrom.Value = dtpTo.Value
            Else
                btnRefresh_Click(sender, e)
            End If
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub
End Class
