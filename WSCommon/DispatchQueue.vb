Imports System.Net
Imports System.Net.Mail
Imports System.ServiceModel
Imports System.Threading
Imports DACommon

''' <summary>
''' The e-mail dispatch queue: each check (the work of the check-queue action) sends the unprocessed
''' e-mail jobs through the SMTP server of the settings, trying each again up to
''' EmailRetryNumberAfterFailure times, and records each job's outcome; registered admin programs
''' are told of the queue and each job.
''' </summary>
<ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single, ConcurrencyMode:=ConcurrencyMode.Multiple)>
Public Class DispatchQueue
    Implements IDispatchJobsService

    ''' <summary>
    ''' Its DataAccess must exist, created by CreateSettingsAndDataAccess, before any member here
    ''' that reads Settings or the database is called.
    ''' </summary>
    Private ReadOnly owner As WindowsServiceCommon
    Private ReadOnly listeners As New Callbacks(Of IDispatchJobsServiceCallback)
    ''' <summary>
    ''' Lock object that lets only one CheckQueue run at a time; a check queued while another is
    ''' sending waits for it and then runs.
    ''' </summary>
    Private ReadOnly checking As New Object
    ''' <summary>
    ''' In the shown code the array is only ever replaced whole, never changed in place, although
    ''' Send does change the jobs inside it.
    ''' </summary>
    Private queue As DispatchJob() = {}
    ''' <summary>
    ''' The job Send is working on; CheckQueue sets it back to Nothing after its loop.
    ''' </summary>
    Private current As DispatchJob
    ''' <summary>
    ''' Date.MinValue until the first check.
    ''' </summary>
    Private lastCheck As Date

    Public Sub New(ByVal owner As WindowsServiceCommon)
        Me.owner = owner
    End Sub

    Private ReadOnly Property Settings As DACommonSettings
        Get
            Return owner.DataAccess.Settings
        End Get
    End Property

    Public Sub RegisterCallback() Implements IRegisterCallback.RegisterCallback
        listeners.Register()
    End Sub

    Public Sub UnregisterCallback() Implements IRegisterCallback.UnregisterCallback
        listeners.Unregister()
    End Sub

    Public Function IsRegistered() As Boolean Implements IRegisterCallback.IsRegistered
        Return listeners.IsRegistered()
    End Function

    Public Sub RefreshQueueFromDB() Implements IDispatchJobsService.RefreshQueueFromDB
        ' Only reloads and reports the queue; nothing is sent until CheckQueue runs.
        queue = LoadQueue()
        GetDispatchQueue()
    End Sub

    Public Sub GetDispatchQueue() Implements IDispatchJobsService.GetDispatchQueue
        ' The fields are copied to locals first, so every listener gets the same snapshot even if
        ' a check replaces them during Notify.
        Dim jobs As DispatchJob() = queue, job As DispatchJob = current
        listeners.Notify(Sub(c) c.SetDispatchQueue(jobs, job))
    End Sub

    Public Sub CheckDBForJobs(ByVal blnReprint As Boolean, ByVal blnCheckForEDIOnly As Boolean, ByVal strEDISiteSys As String) Implements IDispatchJobsService.CheckDBForJobs
        ' Queued on the thread pool so the one-way call returns at once; the check itself then
        ' waits on the checking lock.
        If Not blnCheckForEDIOnly Then ThreadPool.QueueUserWorkItem(Sub() CheckQueue())
    End Sub

    Public Sub GetLastCheckForJobsDate() Implements IDispatchJobsService.GetLastCheckForJobsDate
        Dim checkedAt As Date = lastCheck
        listeners.Notify(Sub(c) c.SetLastQueueCheckDate(checkedAt))
    End Sub

    ''' <summary>The unprocessed e-mail jobs, when e-mail is enabled in the settings.</summary>
    Private Function LoadQueue() As DispatchJob()
        ' Asks for Email jobs only (AvailableDispatchTypes.Email as 1) for this server's
        ' DispatchServerSys, and passes Settings.SMTPEnabled along.
        Dim ds As DataSet = owner.DataAccess.GetDispatchQueueStatus(0, 0, Settings.DispatchServerSys, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                                                                    Nothing, Nothing, ApplicationType.Server, CInt(AvailableDispatchTypes.Email), False, Settings.SMTPEnabled, False, Nothing)
        ' A null DataSet gives an empty queue, so a check that cannot load any jobs sends nothing.
        If ds Is Nothing Then Return New DispatchJob() {}
        ' Field(Of Integer) and Field(Of Date) throw on DBNull, which fails the whole load, while
        ' the string columns may come back as Nothing.
        Return ds.Tables(0).AsEnumerable().Select(
            Function(r) New DispatchJob With {
                .DispatchQueueSys = r.Field(Of Integer)("DispatchQueueSys"), .DispatchType = CType(r.Field(Of Integer)("DispatchType"), AvailableDispatchTypes),
                .Status = CType(r.Field(Of Integer)("Status"), AvailableStatusTypes), .StatusMessage = r.Field(Of String)("StatusMessage"),
                .DateTimeInserted = r.Field(Of Date)("DateTimeInserted"), .NumberOfRetries = r.Field(Of Integer)("NumberOfRetries"),
                .EmailOptions = New DispatchEmailOptions With {
                    .ToAddress = r.Field(Of String)("ToAddress"), .ToName = r.Field(Of String)("ToName"), .FromAddress = r.Field(Of String)("FromAddress"),
                    .FromName = r.Field(Of String)("FromName"), .CCAddress = r.Field(Of String)("CCAddress"), .BCCAddress = r.Field(Of String)("BCCAddress"),
                    .Subject = r.Field(Of String)("Subject"), .Message = r.Field(Of String)("Message")}}).ToArray()
    End Function

    ''' <summary>Sends every unprocessed e-mail job; one check runs at a time.</summary>
    Public Sub CheckQueue()
        SyncLock checking
            ' Stamped before loading, so it records when the check began, not when it ended.
            lastCheck = Date.Now
            queue = LoadQueue()
            Dim found As DispatchJob() = queue
            If found.Length > 0 Then listeners.Notify(Sub(c) c.AddDispatchJobItems(found))
            For Each job As DispatchJob In found
                ' Jobs are sent one after another, in the order the query returned them.
                Send(job)
            Next
            current = Nothing
            ' Cleared after the loop, so between checks GetDispatchQueue reports an empty queue
            ' and no current job, even for jobs that failed.
            queue = New DispatchJob() {}
            ' Pushes lastCheck to the listeners at the end of every check, whether or not it found
            ' jobs.
            GetLastCheckForJobsDate()
        End SyncLock
    End Sub

    Private Sub Send(ByVal job As DispatchJob)
        current = job
        listeners.Notify(Sub(c) c.UpdateCurrentlyProcessedJob(job))
        Dim sys As String = CStr(job.DispatchQueueSys)
        StatusMessages.UpdateStatusMessage(sys, AvailableStatusTypes.EMailing, StatusMessages.Emailing)
        ' For example, an EmailRetryNumberAfterFailure of 2 gives 3 attempts, and a negative
        ' setting gives 1.
        Dim attempts As Integer = 1 + Math.Max(0, Settings.EmailRetryNumberAfterFailure)
        Dim failure As Exception = Nothing
        Dim headerSys As Integer = -1
        Dim mail As MailMessage = Nothing
        Try
            mail = Compose(job)
        Catch ex As Exception
            ' An empty, missing or malformed address: the job can't be sent, whatever the retries.
            failure = ex
            attempts = 0
        End Try
        ' When attempts is 0 the loop body never runs, so failure keeps the Compose exception and
        ' the job goes straight to Error.
        For attempt As Integer = 1 To attempts
            Try
                ' A new client is made for each attempt, and Using disposes it even when Send
                ' throws.
                Using client As New SmtpClient(Settings.SMTPServer)
                    If Not String.IsNullOrEmpty(Settings.SMTPUsername) Then client.Credentials = New NetworkCredential(Settings.SMTPUsername, Settings.SMTPPassword)
                    client.Send(mail)
                End Using
                ' Success clears the failure of an earlier attempt, so only the last attempt
                ' decides the outcome.
                failure = Nothing
                Exit For
            Catch ex As Exception When TypeOf ex Is SmtpException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidOperationException
                failure = ex
            End Try
        Next
        ' Disposed here rather than in a Using block because Compose may have failed and left mail
        ' as Nothing.
        If mail IsNot Nothing Then mail.Dispose()
        If failure Is Nothing Then
            job.Status = AvailableStatusTypes.Completed
            job.StatusMessage = StatusMessages.EmailedSuccessfully
            StatusMessages.UpdateStatusMessage(sys, job.Status, job.StatusMessage)
            owner.DataAccess.InsertLogLine(headerSys, String.Format("E-mail {0} sent", sys), LogLineType.Report, LogStatusType.Successfull, job.EmailOptions.Subject,
                                           job.EmailOptions.ToAddress, job.DispatchQueueSys, "Email", LogHeaderType.Email, LogStatusType.Successfull, "E-mail dispatch")
        Else
            job.Status = AvailableStatusTypes.Error
            job.StatusMessage = String.Format("{0}: {1}", StatusMessages.EmailingFailed, failure.Message)
            ' The attempts passed here is 0 when Compose failed.
            StatusMessages.UpdateStatusMessage(sys, job.Status, job.StatusMessage, False, attempts)
            owner.DataAccess.InsertLogLine(headerSys, String.Format("E-mail {0} failed", sys), LogLineType.ProgramError, LogStatusType.Failure, failure,
                                           job.EmailOptions.ToAddress, job.DispatchQueueSys, "Email", LogHeaderType.Email, LogStatusType.Failure, "E-mail dispatch")
        End If
        ' Listeners are told to drop the job only after its outcome is recorded, whether it
        ' succeeded or failed.
        listeners.Notify(Sub(c) c.RemoveDispatchJobItem(job))
    End Sub

    ''' <summary>The job's e-mail; with ForceEmailsToAddress set it goes to ForceEmailsAddress only.</summary>
    Private Function Compose(ByVal job As DispatchJob) As MailMessage
        Dim options As DispatchEmailOptions = job.EmailOptions
        ' An empty or missing FromAddress falls back to the service's notification address.
        Dim from As String = If(String.IsNullOrEmpty(options.FromAddress), Settings.ServiceNotificationsEmail, options.FromAddress)
        Dim mail As New MailMessage With {.From = New MailAddress(from, options.FromName), .Subject = options.Subject, .Body = options.Message}
        If Settings.ForceEmailsToAddress Then
            ' When forcing, CC and BCC are dropped as well.
            mail.To.Add(Settings.ForceEmailsAddress)
        Else
            ' Semicolons become commas because MailAddressCollection.Add splits on commas; a null
            ' ToAddress throws here, and Send treats that as a Compose failure.
            mail.To.Add(options.ToAddress.Replace(";"c, ","c))
            If Not String.IsNullOrEmpty(options.CCAddress) Then mail.CC.Add(options.CCAddress.Replace(";"c, ","c))
            If Not String.IsNullOrEmpty(options.BCCAddress) Then mail.Bcc.Add(options.BCCAddress.Replace(";"c, ","c))
        End If
        Return mail
    End Function
End Class
