' Dialog for adding or editing one scheduled SQL task: name, SQL command in a syntax-highlighting
' box, schedule, enabled flag and timeout. The caller sets taskSys above zero to edit an existing
' row, which LoadScheduledTaskInfo reads into the controls; otherwise the fields start empty with
' a timeout of 1800. Edit events from the five input controls all go to OriginalDataChanged, which
' sets blnChanged and enables OK, except while the Load handler holds blnLoadingData. OK validates
' and saves through InsertUpdateScheduleAction, Validate parses the command under SET PARSEONLY,
' and Results runs it inside a rolled-back transaction on a background worker and shows the first
' table.
Imports DACommon
Imports HelperLibrary
Imports System.Windows.Forms

''' <summary>
''' Through IHandleService the form receives service start, stop and status notifications from its
''' host; of these, ServiceStopped disables OK and ServiceStarted re-enables Cancel.
''' </summary>
Public Class AddEditScheduledTask
    Implements IHandleService
    ''' <summary>
    ''' True once the user has edited any input control after loading. OK treats False as nothing to
    ''' save and closes with Cancel, and FormClosing asks for confirmation only while it is True. It
    ''' is cleared after a successful save and when the user agrees to discard the edits.
    ''' </summary>
    Dim blnChanged As Boolean = False
    ''' <summary>
    ''' Raised only by the Load handler around LoadScheduledTaskInfo. The TextChanged,
    ''' CheckedChanged and SelectedIndexChanged events fired while the controls are filled from the
    ''' database then do not count as user edits.
    ''' </summary>
    Dim blnLoadingData As Boolean = False

    ''' <summary>
    ''' Key of the task being edited, set by the caller before the form loads. Any value above zero
    ''' selects edit mode and is sent as ScheduleActionSys on both load and save. The default -1, or
    ''' 0, selects add mode, and no key is sent.
    ''' </summary>
    Public taskSys As Integer = -1
    ''' <summary>
    ''' Copied from the loaded row's IsBuiltIn column. When True the name box is locked and OK asks
    ''' for an extra confirmation. The value is written back unchanged on save, and it stays False
    ''' in add mode because Load resets it before loading.
    ''' </summary>
    Dim isBuiltIn As Boolean = False
    ''' <summary>
    ''' Timeout handed to the database calls. It starts at 1800 and is replaced by the stored
    ''' DefaultTimeout in edit mode, or set to 1800 again when that column is null. Each time OK,
    ''' Validate or Results checks txtTimeout, the parsed text overwrites it, so those actions run
    ''' with the value just checked.
    ''' </summary>
    Dim defaultTimeout As Integer? = 1800
    ''' <summary>
    ''' Sent as ScheduleActionTypeSys with every save. Nothing in this form changes it or reads it
    ''' from the loaded row, so edited tasks are saved with this value too.
    ''' </summary>
    Dim scheduleActionTypeSys As Integer = 3


#Region "Database"
    ''' <summary>
    ''' Subscribed in LoadScheduledTaskInfo to the shared settings object. When the database
    ''' settings change, the form disposes itself and any unsaved edits are dropped. A failure while
    ''' disposing is written to the log rather than shown.
    ''' </summary>
    Private Sub DBSettingsChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Me.Dispose()
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub
#End Region


#Region "Form"
    ''' <summary>
    ''' Fills the form for add or edit mode. The order matters: the schedule list, the word
    ''' separators and the highlight rules must be in place before stored values are assigned.
    ''' Selecting cbSchedules by ScheduleSys only works once the combo is bound, and the command
    ''' text is coloured as soon as it is set. Errors are shown in a message box, and the controls
    ''' keep whatever had been filled up to that point.
    ''' </summary>
    Public Sub LoadScheduledTaskInfo()
        Dim ds As DataSet
        Dim args As ArrayList(Of Item)
        Try
            ' Each call adds one more subscription, while the Disposed handler removes one. For
            ' that reason this method is meant to run once per form instance, as the Load handler
            ' does.
            AddHandler CommonData.DataAccess.Settings.DBSettingsChanged, AddressOf DBSettingsChanged

            LoadSchedules()
            LoadSeparators()
            LoadKeyWords()
            ' Edit mode reads the stored task keyed by taskSys. Only the first row of the first
            ' returned table is used, so the query is expected to return just the requested task.
            If Me.taskSys > 0 Then
                Me.Text = "Edit Schedule Task"

                args = New ArrayList(Of Item)
                args.Add(New Item("ScheduleActionSys", Me.taskSys))
                ds = CommonData.DataAccess.GetScheduleAction(args, True)
                ' When no table comes back, the controls keep their defaults. The guard counts
                ' tables, not rows: an empty table makes Rows(0) throw, and the Catch below shows
                ' that error.
                If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
                    txtName.Text = ds.Tables(0).Rows(0)("ScheduleActionName")
                    ' Convert.ToBoolean accepts both a Boolean column and a numeric 0 or 1 value.
                    isBuiltIn = Convert.ToBoolean(ds.Tables(0).Rows(0)("IsBuiltIn"))
                    ' Field(Of Integer?) maps a DBNull DefaultTimeout to Nothing instead of
                    ' throwing, and the next check turns that into 1800. For example, a stored 600
                    ' is shown as 600, and a null is shown as 1800.
                    defaultTimeout = ds.Tables(0).Rows(0).Field(Of Integer?)("DefaultTimeout")
                    If Not defaultTimeout.HasValue Then
                        defaultTimeout = 1800
                    End If

                    txtTimeout.Text = defaultTimeout.Value.ToString()
                    ' Built-in tasks keep their name: the box is disabled, though the unchanged
                    ' name is still sent back on save.
                    txtName.Enabled = Not isBuiltIn
                    chkEnabled.Checked = ds.Tables(0).Rows(0)("Enabled")
                    SHTB.Text = ds.Tables(0).Rows(0)("Command")
                    ' Assigning SelectedValue selects the combo row whose ScheduleSys matches,
                    ' which relies on LoadSchedules having bound the combo above. If the selection
                    ' changes, SelectedIndexChanged also forwards the key to ScheduleActions,
                    ' while blnLoadingData keeps it from marking the form dirty.
                    cbSchedules.SelectedValue = ds.Tables(0).Rows(0)("ScheduleSys")
                End If
            Else
                ' Add mode reads nothing from the database. The name box is enabled explicitly,
                ' and the timeout box shows defaultTimeout, which is 1800 unless the field was
                ' changed before loading.
                Me.Text = "Add Schedule Task"
                txtName.Enabled = True

                If Not defaultTimeout.HasValue Then
                    defaultTimeout = 1800
                End If
                txtTimeout.Text = defaultTimeout.Value.ToString()

            End If

            ' OK starts disabled after the controls are filled. The first real edit enables it
            ' again through OriginalDataChanged.
            btnOk.Enabled = False
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Undoes the AddHandler done in LoadScheduledTaskInfo, so the shared settings object no longer
    ''' references this form and cannot call DBSettingsChanged on it after disposal. This runs on
    ''' every dispose, including the one DBSettingsChanged triggers. If the handler was never added,
    ''' RemoveHandler has nothing to remove and does nothing.
    ''' </summary>
    Private Sub AddEditScheduledTask_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed
        Try
            RemoveHandler CommonData.DataAccess.Settings.DBSettingsChanged, AddressOf DBSettingsChanged
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the default fonts and the icon, then loads the task with blnLoadingData raised.
    ''' LoadScheduledTaskInfo catches its own errors, so the flag is always lowered again here, even
    ''' after a failed load.
    ''' </summary>
    Private Sub AddEditScheduledTask_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            CommonData.SetDefaultFonts(Me)
            Me.Icon = My.Resources.SQL


            'This must be false
            isBuiltIn = False

            ' The flag must cover the whole load. Every control event raised inside it reaches
            ' OriginalDataChanged, which returns early while the flag is True.
            blnLoadingData = True
            LoadScheduledTaskInfo()
            blnLoadingData = False
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs for every close, including the one caused by setting DialogResult. Starting from
    ''' e.Cancel keeps a cancellation already requested by other code. This handler only adds a
    ''' cancellation when there are unsaved edits and the user answers No.
    ''' </summary>
    Private Sub AddEditScheduledTask_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim blnCancelClose As Boolean = e.Cancel

        If blnChanged Then

            ' Button2 makes No the default, so pressing Enter keeps the form open with its edits.
            If MessageBox.Show("Are you sure you want to lose your changes?", "Confirm Cancel", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.No Then
                blnCancelClose = True
            Else
                ' After Yes the edits count as discarded, so blnChanged is cleared and no later
                ' check asks about them again.
                blnChanged = False
            End If
        End If

        e.Cancel = blnCancelClose
    End Sub

    ''' <summary>
    ''' Common target of every edit event. Outside loading it marks the form dirty and enables OK.
    ''' It never clears either of them, so undoing an edit by hand still leaves OK enabled and the
    ''' close prompt active.
    ''' </summary>
    Private Sub OriginalDataChanged()
        ' Events raised while blnLoadingData is True are ignored completely, so nothing done
        ' during the initial fill can enable OK.
        If blnLoadingData = True Then Exit Sub

        blnChanged = True
        btnOk.Enabled = True
    End Sub

    ''' <summary>
    ''' Registers the characters on which the highlighting box splits words: a space, a carriage
    ''' return (13) and a line feed (10). Each call appends to the list, so calling it twice adds
    ''' the same characters twice.
    ''' </summary>
    Sub LoadSeparators()
        SHTB.Seperators.Add(" "c)
        SHTB.Seperators.Add(Convert.ToChar(13))
        SHTB.Seperators.Add(Convert.ToChar(10))
    End Sub

    ''' <summary>
    ''' Builds the SQL colouring rules for SHTB in five groups. Blue is used for T-SQL keywords and
    ''' type names, fuchsia for built-in functions, gray for logical words and symbols, green for
    ''' block and line comments, and red for quoted strings. Word entries use the six-argument
    ''' constructor with WholeWord recognition; comment and string entries use the seven-argument
    ''' form with an opening token and a closing token. Every call appends to HighlightDescriptors,
    ''' so the list grows each time the method runs.
    ''' </summary>
    Sub LoadKeyWords()
        'Keywords
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("nolock", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        ' Type names come first and are written in lower case, while the reserved words that
        ' follow are in upper case. Whether the case of the text must match is up to the
        ' highlighting control.
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("Int", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("nvarchar", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("bigint", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("binary", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("bit", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("char", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("datetime", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("decimal", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("float", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("image", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("money", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("nchar", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("ntext", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("numeric", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("real", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("smalldatetime", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("smallint", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("smallmoney", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("sql_variant", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("text", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("timestamp", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("tinyint", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("uniqueidentifier", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("varbinary", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("varchar", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("xml", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        ' The T-SQL reserved words start here. Each is added with the same blue colour and the
        ' same arguments, so a new keyword needs only a copied line with a different first
        ' argument.
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("ADD", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("PRECISION", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("EXIT", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("PRIMARY", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("ALTER", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("EXTERNAL", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("PRINT", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("FETCH", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("PROC", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("FILE", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("PROCEDURE", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("AS", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("FILLFACTOR", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("PUBLIC", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("ASC", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("FOR", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("RAISERROR", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("AUTHORIZATION", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("FOREIGN", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("READ", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("BACKUP", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("FREETEXT", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("READTEXT", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("BEGIN", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("FREETEXTTABLE", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("RECONFIGURE", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("FROM", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("REFERENCES", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("BREAK", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("FULL", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("REPLICATION", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("BROWSE", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("FUNCTION", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("RESTORE", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("BULK", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("GOTO", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("RESTRICT", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("BY", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("GRANT", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("RETURN", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("CASCADE", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("GROUP", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("REVERT", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("CASE", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("HAVING", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("REVOKE", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("CHECK", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("HOLDLOCK", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("CHECKPOINT", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("IDENTITY", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("ROLLBACK", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("CLOSE", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("IDENTITY_INSERT", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("ROWCOUNT", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("CLUSTERED", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("IDENTITYCOL", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("ROWGUIDCOL", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        ' COALESCE, CONVERT, SESSION_USER, SYSTEM_USER, CURRENT_TIMESTAMP, CURRENT_USER, NULLIF
        ' and USER are also added in lower case in the fuchsia group below. Which colour such a
        ' word gets is decided by the control.
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("COALESCE", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("IF", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("RULE", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("COLLATE", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("SAVE", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("COLUMN", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("INDEX", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("SCHEMA", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("COMMIT", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("COMPUTE", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("INSERT", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("SELECT", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("CONSTRAINT", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("INTERSECT", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("SESSION_USER", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("CONTAINS", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("INTO", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("SET", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("CONTAINSTABLE", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("SETUSER", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("CONTINUE", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("SHUTDOWN", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("CONVERT", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("KEY", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("SOME", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("CREATE", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("KILL", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("STATISTICS", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("SYSTEM_USER", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("CURRENT", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("TABLE", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("CURRENT_DATE", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("LINENO", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("TABLESAMPLE", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("CURRENT_TIME", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("LOAD", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("TEXTSIZE", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("CURRENT_TIMESTAMP", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("MERGE", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("THEN", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("CURRENT_USER", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("NATIONAL", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("TO", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("CURSOR", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("NOCHECK", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("TOP", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("DATABASE", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("NONCLUSTERED", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("TRAN", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("DBCC", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("TRANSACTION", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("DEALLOCATE", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("TRIGGER", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("DECLARE", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("NULLIF", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("TRUNCATE", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("DEFAULT", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("OF", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("TSEQUAL", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("DELETE", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("OFF", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("UNION", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("DENY", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("OFFSETS", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("UNIQUE", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("DESC", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("ON", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("DISK", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("OPEN", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("UPDATE", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("DISTINCT", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("OPENDATASOURCE", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("UPDATETEXT", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("DISTRIBUTED", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("OPENQUERY", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("USE", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("DOUBLE", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("OPENROWSET", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("USER", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("DROP", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("OPENXML", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("VALUES", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("DUMP", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("OPTION", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("VARYING", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("ELSE", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("VIEW", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("END", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("ORDER", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("WAITFOR", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("ERRLVL", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("WHEN", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("ESCAPE", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("OVER", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("WHERE", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("EXCEPT", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("PERCENT", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("WHILE", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("EXEC", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("WITH", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("EXECUTE", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("PLAN", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("WRITETEXT", Color.Blue, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))

        'Functions
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("isnull", Color.Fuchsia, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        ' In the function group, isnull and max are the only names not also present in the blue
        ' list; the others repeat blue entries in lower case.
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("max", Color.Fuchsia, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("coalesce", Color.Fuchsia, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("session_user", Color.Fuchsia, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("convert", Color.Fuchsia, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("system_user", Color.Fuchsia, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("current_timestamp", Color.Fuchsia, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("current_user", Color.Fuchsia, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("nullif", Color.Fuchsia, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("user", Color.Fuchsia, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))

        'Conditions and Others
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("and", Color.Gray, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        ' Logical operators, null tests, join kinds and predicates share the gray of the symbols
        ' below. None of these words appears in the blue list.
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("or", Color.Gray, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("not", Color.Gray, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("is", Color.Gray, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("left", Color.Gray, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("right", Color.Gray, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("outer", Color.Gray, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("inner", Color.Gray, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("join", Color.Gray, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("null", Color.Gray, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("exists", Color.Gray, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("all", Color.Gray, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("any", Color.Gray, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("between", Color.Gray, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("in", Color.Gray, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("cross", Color.Gray, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("like", Color.Gray, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("unpivot", Color.Gray, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("pivot", Color.Gray, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, True))

        'Symbols
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("~", Color.Gray, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, False))
        ' Symbols use the same Word type and WholeWord recognition as the words above, but pass
        ' False as the last argument where every word entry passes True. The less-than sign
        ' appears again three lines down, and both descriptors stay in the list.
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("<", Color.Gray, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, False))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor(">", Color.Gray, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, False))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor(",", Color.Gray, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, False))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("<", Color.Gray, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, False))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("+", Color.Gray, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, False))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor(")", Color.Gray, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, False))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("(", Color.Gray, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, False))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("*", Color.Gray, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, False))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("&", Color.Gray, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, False))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("^", Color.Gray, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, False))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("%", Color.Gray, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, False))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("!", Color.Gray, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, False))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("|", Color.Gray, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, False))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("/", Color.Gray, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, False))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("}", Color.Gray, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, False))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("{", Color.Gray, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, False))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor(";", Color.Gray, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, False))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor(":", Color.Gray, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, False))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor(".", Color.Gray, Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Word, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.WholeWord, False))

        'Delimiters
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("/*", "*/", UrielGuy.SyntaxHighlightingTextBox.DescriptorType.ToCloseToken, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.StartsWith, Color.Green, Nothing, False))
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("--", Nothing, UrielGuy.SyntaxHighlightingTextBox.DescriptorType.Line, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.StartsWith, Color.Green, Nothing, False))

        'Strings
        SHTB.HighlightDescriptors.Add(New UrielGuy.SyntaxHighlightingTextBox.HighlightDescriptor("'", "'", UrielGuy.SyntaxHighlightingTextBox.DescriptorType.ToCloseToken, UrielGuy.SyntaxHighlightingTextBox.DescriptorRecognition.StartsWith, Color.Red, Nothing, False))

    End Sub

    ''' <summary>
    ''' Binds cbSchedules to the first table returned by GetSchedule, called with no filter
    ''' arguments. When no table comes back, the combo keeps its previous binding, which matters
    ''' when the list is reloaded from ScheduleActions_SchedulesAddedOrChanged.
    ''' </summary>
    Public Sub LoadSchedules()
        Dim ds As DataSet

        ds = CommonData.DataAccess.GetSchedule(Nothing, True)
        If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
            ' DisplayMember and ValueMember are set before DataSource, so the binding uses the
            ' named columns from the start. Both columns must exist in the returned table, and
            ' SelectedValue then yields the row's ScheduleSys.
            cbSchedules.DisplayMember = "ScheduleName"
            cbSchedules.ValueMember = "ScheduleSys"
            cbSchedules.DataSource = ds.Tables(0)
        End If
    End Sub

    ''' <summary>
    ''' Saves the task. With no edits it just closes with Cancel. Otherwise it asks again for
    ''' built-in tasks and validates the name, command, schedule and timeout in that order; the
    ''' first failure focuses its control and stops. It then creates any backup folder named in the
    ''' command, sends the values to InsertUpdateScheduleAction, closes with OK and asks the service
    ''' to reload its schedules. Any exception before DialogResult is set keeps the form open with
    ''' an error box.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Dim command As String

        ' Without edits nothing is written, and the dialog reports Cancel as if Cancel had been
        ' clicked.
        If Not blnChanged Then
            DialogResult = Windows.Forms.DialogResult.Cancel
            Exit Sub
        End If

        ' index and index2 mark the start and end of the backup folder text found in the command
        ' below.
        Dim index As Integer
        Dim index2 As Integer

        Try


            ' Built-in tasks need an extra Yes. Answering No returns without saving and leaves
            ' blnChanged set, so the form stays open and dirty.
            If isBuiltIn Then
                If MessageBox.Show("Are you sure you want to change this system task?", "Save", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = System.Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If
            End If

            ' The trimmed text is what gets validated, scanned for a backup path and stored, so
            ' leading and trailing whitespace and blank lines are not saved.
            command = SHTB.Text.Trim()

            ' A name made only of spaces counts as empty because of Trim.
            If txtName.Text.Trim() = String.Empty Then
                txtName.Focus()
                AdvMessageBoxExt.Show("Enter a valid task name.", "Error", HelperLibrary.AdvMessageBoxIcon.Error)
                Exit Sub
            End If

            ' command was trimmed above, so a command of only spaces or line breaks is rejected
            ' here.
            If command = String.Empty Then
                SHTB.Focus()
                AdvMessageBoxExt.Show("Enter a valid sql query.", "Error", HelperLibrary.AdvMessageBoxIcon.Error)
                Exit Sub
            End If

            ' SelectedValue is Nothing when the combo is empty or has no selection. A value whose
            ' string form is empty is rejected too.
            If cbSchedules.SelectedValue Is Nothing OrElse cbSchedules.SelectedValue.ToString() = String.Empty Then
                cbSchedules.Focus()
                AdvMessageBoxExt.Show("Select a valid schedule.", "Error", HelperLibrary.AdvMessageBoxIcon.Error)
                Exit Sub
            End If

            ' Rejects an empty box, text that is not a whole number, and values at or below zero.
            ' For example, 90 passes and sets defaultTimeout to 90, while 0, -5, 1.5 and abc fail.
            ' TryParse writes straight into defaultTimeout, so the number parsed here is the one
            ' saved below.
            If String.IsNullOrEmpty(txtTimeout.Text) OrElse Not Integer.TryParse(txtTimeout.Text, defaultTimeout) OrElse defaultTimeout <= 0 Then
                txtTimeout.Focus()
                AdvMessageBoxExt.Show("Enter a valid number.", "Error", HelperLibrary.AdvMessageBoxIcon.Error)
                Exit Sub
            End If

            Dim args As ArrayList(Of Item)
            args = New ArrayList(Of Item)
            ' Only edits carry ScheduleActionSys. Its absence is the only difference between the
            ' add and edit argument lists built here.
            If Me.taskSys > 0 Then
                args.Add(New Item("ScheduleActionSys", Me.taskSys))
            End If


            Dim ds As DataSet
            ' If the command assigns @BackupLocation, the text between the next pair of single
            ' quotes is treated as a folder and created before saving. For SET @BackupLocation =
            ' 'X:\Bak\', the first quote is found, index moves one past it, index2 finds the
            ' closing quote, and Substring returns X:\Bak\. Only the first occurrence is handled.
            ' The match ignores case but needs exactly one space after SET, and empty quotes give
            ' index2 equal to index, so nothing is created.
            index = command.IndexOf("SET @BackupLocation", 0, StringComparison.CurrentCultureIgnoreCase)
            If index >= 0 Then
                index = command.IndexOf("'", index, StringComparison.CurrentCultureIgnoreCase)
                If index >= 0 Then
                    index += 1
                    index2 = command.IndexOf("'", index, StringComparison.CurrentCultureIgnoreCase)
                    If index2 > index Then
                        ' If creating the folder throws, the outer Catch shows the error and
                        ' nothing is saved.
                        CommonDataAccess.CreateDirectory(command.Substring(index, index2 - index))
                    End If
                End If
            End If

            ' The name is trimmed as in the check above, so a name with surrounding spaces is
            ' saved without them.
            args.Add(New Item("ScheduleActionName", txtName.Text.Trim()))
            args.Add(New Item("Command", command))

            ' Enabled is sent as 1 or 0, while IsBuiltIn below is sent as a Boolean.
            args.Add(New Item("Enabled", Convert.ToInt32(chkEnabled.Checked)))
            ' SelectedValue holds the chosen row's ScheduleSys, as configured by ValueMember in
            ' LoadSchedules.
            args.Add(New Item("ScheduleSys", cbSchedules.SelectedValue))
            args.Add(New Item("ScheduleActionTypeSys", Me.scheduleActionTypeSys))
            args.Add(New Item("IsBuiltIn", isBuiltIn))
            ' At this point defaultTimeout holds the value just parsed from txtTimeout.
            args.Add(New Item("DefaultTimeout", defaultTimeout))

            ' If this call throws, control jumps to the outer Catch, the error is shown and the
            ' form stays open with its edits.
            ds = CommonData.DataAccess.InsertUpdateScheduleAction(args)

            ' blnChanged is cleared before DialogResult is set. Setting DialogResult closes the
            ' modal form, and FormClosing would otherwise ask about losing changes that were just
            ' saved.
            blnChanged = False
            DialogResult = Windows.Forms.DialogResult.OK

            ' The save and the dialog result are already done, so a failed service notification
            ' does not undo them. A WCF CommunicationException, such as an unreachable service, is
            ' only logged; any other exception is shown.
            Try
                If CommonData.ServiceInfo IsNot Nothing Then
                    CommonData.ServiceInfo.RefreshSchedulesWithActions()
                End If
            Catch ex As System.ServiceModel.CommunicationException
                DALogReport.WriteLine(ex)
            Catch ex As Exception
                AdvMessageBoxExt.Show(ex)
            End Try
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Setting DialogResult starts the close. FormClosing then asks for confirmation when there are
    ''' unsaved edits, and answering No keeps the form open.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' One handler serves the command box, the name box and the timeout box. Any text change marks
    ''' the form dirty unless it happens during loading.
    ''' </summary>
    Private Sub SHTB_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SHTB.TextChanged, txtName.TextChanged, txtTimeout.TextChanged
        OriginalDataChanged()
    End Sub

    ''' <summary>
    ''' Marks the form dirty first, then forwards the selected row's ScheduleSys to ScheduleActions.
    ''' Exceptions are written to the log instead of being shown.
    ''' </summary>
    Private Sub cbSchedules_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbSchedules.SelectedIndexChanged
        Try
            OriginalDataChanged()

            ' An index of -1 means no row is selected, for example while the combo is empty or
            ' being rebound. Nothing is forwarded then, although the form has already been marked
            ' dirty.
            If cbSchedules.SelectedIndex = -1 Then
                Exit Sub
            End If

            ScheduleActions.ScheduleSys = cbSchedules.SelectedValue
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The enabled check box counts as an edit, just like the text boxes.
    ''' </summary>
    Private Sub chkEnabled_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkEnabled.CheckedChanged
        OriginalDataChanged()
    End Sub


#End Region

    ''' <summary>
    ''' Checks the command's syntax without running it. The empty-command and timeout checks match
    ''' the ones in OK. The command is sent after SET PARSEONLY ON through the connection held in
    ''' current, and PARSEONLY is switched off again before that connection is closed. Any error
    ''' from the two calls is kept in ex1 and reported only after cleanup, so the cursor is reset
    ''' and exactly one message box appears.
    ''' </summary>
    Private Sub btnValidate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnValidate.Click
        If SHTB.Text.Trim() = String.Empty Then
            SHTB.Focus()
            AdvMessageBoxExt.Show("Sql Query cannot be empty.", "Error")
            Exit Sub
        End If

        If String.IsNullOrEmpty(txtTimeout.Text) OrElse Not Integer.TryParse(txtTimeout.Text, defaultTimeout) OrElse defaultTimeout <= 0 Then
            txtTimeout.Focus()
            AdvMessageBoxExt.Show("Enter a valid number.", "Error", HelperLibrary.AdvMessageBoxIcon.Error)
            Exit Sub
        End If

        ' current starts as Nothing and is passed to each ExecuteCommandEx call. The cleanup below
        ' acts only if it then holds a connection that is not closed.
        Dim current As Data.SqlClient.SqlConnection = Nothing
        Dim commandText As System.Text.StringBuilder
        ' ex1 keeps the failure from the two calls until cleanup has finished.
        Dim ex1 As Exception = Nothing

        Try
            Cursor.Current = Cursors.WaitCursor

            ' With PARSEONLY ON, SQL Server checks the syntax of later batches without compiling
            ' or executing them. The setting belongs to the session, so the command must go
            ' through the same connection, passed as current, for it to apply. The 60 here and in
            ' the OFF call is a fixed timeout for these SET statements; the command itself uses
            ' defaultTimeout.
            commandText = New System.Text.StringBuilder(" SET PARSEONLY ON ")
            DACommon.DataAccess.ExecuteCommandEx(current, commandText.ToString(), True, True, 60)

            commandText = New System.Text.StringBuilder(SHTB.Text)


            ' For example, SELEC 1 fails here and its error is kept in ex1, while a SELECT from a
            ' table that does not exist passes, because parsing does not resolve object names.
            DACommon.DataAccess.ExecuteCommandEx(current, commandText.ToString(), True, True, defaultTimeout.Value)


        Catch ex As Exception
            ex1 = ex
        End Try

        Try
            ' Cleanup runs whether or not the command failed. It turns PARSEONLY off on the
            ' still-open connection and closes it. A failure here is logged and does not replace
            ' ex1.
            If Not current Is Nothing AndAlso current.State <> ConnectionState.Closed Then
                commandText = New System.Text.StringBuilder(" SET PARSEONLY OFF ")
                DACommon.DataAccess.ExecuteCommandEx(current, commandText.ToString(), True, True, 60)

                current.Close()
            End If
        Catch ex2 As Exception
            DALogReport.WriteLine(ex2)
        Finally
            ' The cursor reset and the single result message are in Finally, so they happen even
            ' if the cleanup throws.
            Cursor.Current = Cursors.Default

            If Not ex1 Is Nothing Then
                AdvMessageBoxExt.Show(ex1, "Error", HelperLibrary.AdvMessageBoxIcon.Error, True)
            Else
                AdvMessageBoxExt.Show("The command was validated successfully.", "Validation", HelperLibrary.AdvMessageBoxIcon.Information, True)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Only Cancel is enabled again. After ServiceStopped, OK becomes available again only through
    ''' the next edit, via OriginalDataChanged.
    ''' </summary>
    Public Sub ServiceStarted() Implements IHandleService.ServiceStarted
        btnCancel.Enabled = True
    End Sub

    ''' <summary>
    ''' Disabling OK prevents saving while the service is stopped. blnChanged is left as it is, so
    ''' the close prompt still applies.
    ''' </summary>
    Public Sub ServiceStopped() Implements IHandleService.ServiceStopped
        btnOk.Enabled = False
    End Sub

    Public Sub ServiceStatusChanged(ByVal state As String) Implements IHandleService.ServiceStatusChanged
        Try

        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    Private Sub AddEditScheduledTask_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        MessageBox.Show(e.KeyChar)
    End Sub

    ''' <summary>
    ''' Runs the command to show its output without keeping its changes. The command is wrapped in
    ''' BEGIN TRANSACTION and ROLLBACK TRANSACTION and executed on bwResults. The wait cursor and
    ''' the disabled Results button set here are undone in bwResults_RunWorkerCompleted.
    ''' </summary>
    Private Sub btnResults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnResults.Click
        Dim commandText As System.Text.StringBuilder

        Try
            If SHTB.Text.Trim() = String.Empty Then
                SHTB.Focus()
                AdvMessageBoxExt.Show("Sql Query cannot be empty.", "Error")
                Exit Sub
            End If

            If String.IsNullOrEmpty(txtTimeout.Text) OrElse Not Integer.TryParse(txtTimeout.Text, defaultTimeout) OrElse defaultTimeout <= 0 Then
                txtTimeout.Focus()
                AdvMessageBoxExt.Show("Enter a valid number.", "Error", HelperLibrary.AdvMessageBoxIcon.Error)
                Exit Sub
            End If


            ' For example, SELECT 1 becomes " BEGIN TRANSACTION SELECT 1 ROLLBACK TRANSACTION ".
            ' The spaces keep the added words apart from the user's text, which is appended
            ' untrimmed. Statements that SQL Server does not allow inside a transaction, such as
            ' BACKUP, fail within this wrapper, and the completion handler treats that case
            ' specially.
            commandText = New System.Text.StringBuilder(" BEGIN TRANSACTION ")
            commandText.Append(SHTB.Text)
            commandText.Append(" ROLLBACK TRANSACTION ")

            ' BackgroundWorker throws if RunWorkerAsync is called while it is busy, so a click
            ' during a run does nothing. The cursor and the button change only when a run actually
            ' starts.
            If Not bwResults.IsBusy Then
                bwResults.RunWorkerAsync(commandText.ToString())
                Me.UseWaitCursor = True
                btnResults.Enabled = False
            End If

        Catch ex As Exception
            AdvMessageBoxExt.Show(ex, "Error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Raised by ScheduleActions when schedules are added or changed. The list is rebound and the
    ''' previous selection restored by key, so the user's choice survives the reload. Rebinding can
    ''' raise SelectedIndexChanged, which marks the form dirty because blnLoadingData is not set
    ''' here.
    ''' </summary>
    Private Sub ScheduleActions_SchedulesAddedOrChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ScheduleActions.SchedulesAddedOrChanged
        Try
            ' Kept as Object because SelectedValue is untyped, and put back unchanged after
            ' rebinding.
            Dim scheduleSys As Object = cbSchedules.SelectedValue

            LoadSchedules()

            cbSchedules.SelectedValue = scheduleSys
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Opens this dialog's anchor in the sqltasks help page. Failures are shown to the user.
    ''' </summary>
    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        Try
            CommonData.CustomActions.OpenHelp("sqltasks.htm#addedittask")
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on a worker thread. It receives the wrapped command, runs it with ExecuteCommand and
    ''' passes the result to RunWorkerCompleted through e.Result. Exceptions are not caught here;
    ''' BackgroundWorker delivers them as e.Error. defaultTimeout is read on this thread after
    ''' btnResults_Click has just stored the parsed value.
    ''' </summary>
    Private Sub bwResults_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bwResults.DoWork
        Dim commandText As String = TryCast(e.Argument, String)

        ' An empty argument leaves e.Result as Nothing, which the completion handler reports as a
        ' query that returns no data.
        If String.IsNullOrEmpty(commandText) Then
            Exit Sub
        End If

        e.Result = DACommon.DataAccess.ExecuteCommand(commandText, True, True, defaultTimeout.Value)
    End Sub

    ''' <summary>
    ''' Restores the UI after a Results run and shows the outcome: an error box, an information
    ''' message, or the first result table in the grid.
    ''' </summary>
    Private Sub bwResults_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bwResults.RunWorkerCompleted
        Dim ds As DataSet

        Try
            ' Once the form is disposed or has no window handle its controls cannot be updated, so
            ' nothing is touched. A cancelled run is ignored as well.
            If Me.IsDisposed OrElse e.Cancelled OrElse Not Me.IsHandleCreated Then Exit Sub


            ' BackgroundWorker raises this event on the thread that started it, normally the UI
            ' thread. If it arrives on another thread, the handler re-posts itself through
            ' BeginInvoke with the same arguments and exits.
            If Me.InvokeRequired Then
                Me.BeginInvoke(New System.ComponentModel.RunWorkerCompletedEventHandler(AddressOf bwResults_RunWorkerCompleted), New Object() {sender, e})
                Exit Sub
            End If

            ' From here on the code runs on the UI thread. The wait cursor and the Results button
            ' are restored before any message is shown, including for errors.
            Me.UseWaitCursor = False
            btnResults.Enabled = True

            ' The error is first searched for a SqlException. A message containing lower-case
            ' backup (the test is case-sensitive) is shown as information that the query returns
            ' no data, which covers commands SQL Server rejects inside the transaction wrapper.
            ' Other SQL errors, and errors with no SqlException, are shown as errors.
            If e.Error IsNot Nothing Then
                Dim ex As Data.SqlClient.SqlException = HelperLibrary.PException.GetFirstOccurenceOfException(Of Data.SqlClient.SqlException)(e.Error)
                If ex IsNot Nothing Then
                    If ex.Message.Contains("backup") Then
                        AdvMessageBoxExt.Show("Query doesn't return Data.", "Information", HelperLibrary.AdvMessageBoxIcon.Information, True)
                        Exit Sub
                    Else

                        AdvMessageBoxExt.Show(ex, "Error", True)
                        Exit Sub
                    End If
                Else

                    AdvMessageBoxExt.Show(e.Error, "Error", True)
                    Exit Sub
                End If
            End If

            ' Only the first table is bound to the grid, replacing earlier results. A missing
            ' DataSet, for example from an empty argument, or one with no tables, gives the
            ' information message and leaves the grid as it was.
            ds = TryCast(e.Result, DataSet)
            If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
                dataGridViewQueryResults.DataSource = ds.Tables(0)
            Else
                AdvMessageBoxExt.Show("Query doesn't return Data.", "Information", HelperLibrary.AdvMessageBoxIcon.Information)
            End If
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try

    End Sub

  
End Class
