' Runs one bulk user synchronization for an organization, using a filter template that names
' Active Directory paths and a search filter. StartSync loads the template, checks the license and
' the hosting mode, and connects to the directory. It then fills one list from Active Directory
' (LoadADUsers) and one from the database contacts (LoadDBUsers), compares the two sorted lists,
' and gives every user an action. Each user then runs its own StartSyncUser, either on the calling
' thread or on the thread pool. Progress comes back through user_UserSynchronized, and SaveLog
' writes a log header and then each AD user's log. The cancel flag and processedUsersCount are
' shared with pool threads during a run.
Imports HelperLibrary
Imports System.DirectoryServices


''' <summary>
''' Carries the SyncUser that finished syncing; user_UserSynchronized passes it unchanged to this
''' collection's UserSynchronized subscribers.
''' </summary>
Public Class SyncUserEventArgs
    Inherits EventArgs

    Private user_Renamed As SyncUser

    Public ReadOnly Property User() As SyncUser
        Get
            Return user_Renamed
        End Get
    End Property

    Public Sub New(ByVal user As SyncUser)
        user_Renamed = user
    End Sub
End Class

Public Class SyncUserCollection

    Public Event UserSynchronized As UserEventHandler
    Public Event SynchronizationCompleted As EventHandler
    Public Event StateChanged As EventHandler
    Public Event ProgressChanged As EventHandler(Of EventArgs(Of Integer, Integer))
    Public Event StatusInfoChanged As EventHandler(Of EventArgs(Of String))
    ''' <summary>
    ''' Stays -1 until LoadDBUsers gets a contact table, and then holds the database row count, not
    ''' the AD count. Each StartSync resets it to -1.
    ''' </summary>
    Public UsersCount As Integer = -1
    ''' <summary>
    ''' Shared with pool threads: user_UserSynchronized raises it through Interlocked.Increment, and
    ''' StartSync sets it back to zero at the start of a run.
    ''' </summary>
    Public processedUsersCount As Integer
    ''' <summary>
    ''' Holds the id returned by InsertLogHeader once SaveLog has written a header.
    ''' </summary>
    Public LogHeaderID As Integer? = Nothing
    Public TemplateHeader As New TemplateHeader
    Public GeneralError As String = String.Empty
    ''' <summary>
    ''' StartSync sets this to Completed, Canceled or Failed, and SaveLog writes nothing while it is
    ''' still NotProcessed.
    ''' </summary>
    Private actionStatus_Renamed As DACommon.LogStatusType = DACommon.LogStatusType.NotProcessed
    Private type_Renamed As SyncType = SyncType.Manual

    ''' <summary>
    ''' The AD list and the DB list report inserts and removals to this collection, which keeps each
    ''' user's SyncUserColl back-reference. mergedItems has no such handlers; it is filled from the
    ''' comparer's output and is the work list that StartSync runs.
    ''' </summary>
    Private adItems_Renamed As New ArrayList(Of SyncUser)
    Private dbItems_Renamed As New ArrayList(Of SyncUser)
    Private mergedItems_Renamed As New ArrayList(Of SyncUser)
    ''' <summary>
    ''' Set when the collection is constructed; StartSync refreshes it only for non-Auto runs, so an
    ''' Auto run keeps the earlier value.
    ''' </summary>
    Private start_Renamed As DateTime = DateTime.Now
    Private end_Renamed As DateTime
    Private settings_Renamed As JalvoBexSettings
    Private dataAcessObj As EvtaRioServerDataAccess
    Private cancel_Renamed As Boolean
    Private lastError_Renamed As Exception
    Private aDirectory_Renamed As AD
    Private internalOnProgress_Renamed As Boolean = False


    ''' <summary>
    ''' The setter raises StateChanged on every assignment, even when the value does not change.
    ''' StartSync sets it True before loading anything and resets it in its last Finally.
    ''' </summary>
    Private Property InternalOnProgress() As Boolean
        Get
            Return internalOnProgress_Renamed
        End Get
        Set(ByVal value As Boolean)
            internalOnProgress_Renamed = value
            RaiseEvent StateChanged(Me, EventArgs.Empty)
        End Set
    End Property

    Public ReadOnly Property OnProgress() As Boolean
        Get
            Return InternalOnProgress
        End Get
    End Property

    Public Property ADirectory() As AD
        Get
            Return aDirectory_Renamed
        End Get
        Set(ByVal value As AD)
            aDirectory_Renamed = value
        End Set
    End Property

    Public ReadOnly Property ActionStatus() As DACommon.LogStatusType
        Get
            Return actionStatus_Renamed
        End Get
    End Property

    Public Property DataAcess() As EvtaRioServerDataAccess
        Get
            Return dataAcessObj
        End Get
        Set(ByVal value As EvtaRioServerDataAccess)
            dataAcessObj = value
        End Set
    End Property

    Public ReadOnly Property LastError() As Exception
        Get
            Return lastError_Renamed
        End Get
    End Property

    ''' <summary>
    ''' Setting True marks each AD-list user that is still NotProcessed as cancelled; users found
    ''' only in the database are not flagged here. Setting False leaves the per-user flags as they
    ''' are.
    ''' </summary>
    Public Property Cancel() As Boolean
        Get
            Return cancel_Renamed
        End Get
        Set(ByVal value As Boolean)
            cancel_Renamed = value

            If cancel_Renamed = True Then
                For Each item As SyncUser In adItems_Renamed
                    If item.ActionStatus = DACommon.LogStatusType.NotProcessed Then
                        item.Cancel = True
                    End If
                Next
            End If
        End Set
    End Property

    Public Property Settings() As JalvoBexSettings
        Get
            Return settings_Renamed
        End Get
        Set(ByVal value As JalvoBexSettings)
            settings_Renamed = value
        End Set
    End Property

    Public ReadOnly Property [End]() As DateTime
        Get
            Return end_Renamed
        End Get
    End Property

    Public ReadOnly Property Start() As DateTime
        Get
            Return start_Renamed
        End Get
    End Property

    ''' <summary>
    ''' Returns the live AD list, not a copy. The next StartSync clears and refills it.
    ''' </summary>
    Public ReadOnly Property Items() As ArrayList(Of SyncUser)
        Get
            Return adItems_Renamed
        End Get
    End Property

    Public Property Type() As SyncType
        Get
            Return type_Renamed
        End Get
        Set(ByVal value As SyncType)
            type_Renamed = value
        End Set
    End Property

    ''' <summary>
    ''' True only when the available worker and I/O thread counts both equal the pool maximums. That
    ''' means no pool thread is busy anywhere in the process, so unrelated pool work also keeps this
    ''' False.
    ''' </summary>
    Private ReadOnly Property IsThreadPoolFinished() As Boolean
        Get
            Dim availThreads As Integer
            Dim availAsyncThreads As Integer
            Dim maxThreads As Integer
            Dim maxAsyncThreads As Integer

            Threading.ThreadPool.GetMaxThreads(maxThreads, maxAsyncThreads)
            Threading.ThreadPool.GetAvailableThreads(availThreads, availAsyncThreads)

            If maxThreads = availThreads AndAlso maxAsyncThreads = availAsyncThreads Then
                Return True
            End If

            Return False
        End Get
    End Property

    ''' <summary>
    ''' True when either kind of pool thread has none left. StartSync polls this every 500 ms before
    ''' it queues the next user.
    ''' </summary>
    Private ReadOnly Property IsThreadPoolFull() As Boolean
        Get
            Dim availThreads As Integer
            Dim availAsyncThreads As Integer

            Threading.ThreadPool.GetAvailableThreads(availThreads, availAsyncThreads)

            If availThreads = 0 OrElse availAsyncThreads = 0 Then
                Return True
            End If

            Return False
        End Get
    End Property

    ''' <summary>
    ''' Joins the AD and DB lists to this collection, so every user added to either list points back
    ''' here and loses the reference when it is removed.
    ''' </summary>
    Public Sub New()
        AddHandler adItems_Renamed.ItemInserted, AddressOf items_ItemInserted
        AddHandler adItems_Renamed.ItemRemoved, AddressOf items_ItemRemoved
        AddHandler dbItems_Renamed.ItemInserted, AddressOf items_ItemInserted
        AddHandler dbItems_Renamed.ItemRemoved, AddressOf items_ItemRemoved
    End Sub

    ''' <summary>
    ''' Thread-pool callback. A state object that is not a SyncUser is ignored.
    ''' </summary>
    Private Sub ThreadProc(ByVal ob As Object)
        If TypeOf ob Is SyncUser Then
            Dim su As SyncUser = TryCast(ob, SyncUser)
            su.StartSyncUser()
        End If
    End Sub

    Private Sub items_ItemRemoved(ByVal e As ArrayListEventArgs(Of SyncUser))
        e.Item.SyncUserColl = Nothing
    End Sub

    Private Sub items_ItemInserted(ByVal e As ArrayListEventArgs(Of SyncUser))
        e.Item.SyncUserColl = Me
    End Sub

    ''' <summary>
    ''' Queries by the OrganizationSys already in TemplateHeader. Unless linesOnly is True, it
    ''' copies the first header row into TemplateHeader, turning a null Intranet into 0 and a null
    ''' ScheduleSys into -1. It then rebuilds the template lines from the same parameters and clears
    ''' LoadTemplate, so a Manual run will not reload the template until that flag is set again.
    ''' </summary>
    Public Sub LoadFilterTemplate(Optional ByVal linesOnly As Boolean = False)
        Dim dtSet As DataSet
        Dim tempHeaderLikParams As New ArrayList(Of Item)
        tempHeaderLikParams = New ArrayList(Of Item)
        tempHeaderLikParams.Add(New Item("OrganizationSys", TemplateHeader.OrganizationSys))
        Dim intrVal As Byte?

        If Not linesOnly Then
            dtSet = DataAcess.GetADTemplateHeader(tempHeaderLikParams, True)

            If dtSet Is Nothing Then
                ' A Nothing result throws. Rows(0) also needs at least one row, or the call fails
                ' with an index error.
                Throw New ADException("No Template Found.")
            End If

            ' For example, a null Intranet becomes 0, and StartSync then rejects the run with its
            ' customer-hosted error.
            intrVal = dtSet.Tables(0).Rows(0).Field(Of Byte?)("Intranet")
            TemplateHeader.Intranet = If(intrVal Is Nothing, 0, CInt(intrVal.Value))
            TemplateHeader.Filter = dtSet.Tables(0).Rows(0).Field(Of String)("Filter")
            TemplateHeader.OrganizationSys = dtSet.Tables(0).Rows(0).Field(Of Integer)("OrganizationSys")
            TemplateHeader.OrgName = dtSet.Tables(0).Rows(0).Field(Of String)("OrgName")
            TemplateHeader.TemplateDate = dtSet.Tables(0).Rows(0).Field(Of DateTime)("TemplateDate")
            TemplateHeader.LicenseKey = dtSet.Tables(0).Rows(0).Field(Of String)("LicenseKey")
            Dim schudeSys As Integer? = dtSet.Tables(0).Rows(0).Field(Of Integer?)("ScheduleSys")
            TemplateHeader.ScheduleSys = If(schudeSys Is Nothing, -1, schudeSys.Value)
        End If

        dtSet = DataAcess.GetADTemplateLine(tempHeaderLikParams, True)

        If dtSet Is Nothing Then
            Throw New ADException("The Filter template is empty.")
        End If

        If TemplateHeader Is Nothing Then
            TemplateHeader = New TemplateHeader
        End If

        ' The lines are cleared before the rebuild, so calling this again does not duplicate them.
        TemplateHeader.Lines.Clear()

        For Each dr As DataRow In dtSet.Tables(0).Rows
            ' ADItemTypeSys is cast to ADItemType; LoadADUsers treats User lines one way, OU and
            ' Group lines another, and throws on any other type.
            TemplateHeader.Lines.Add(New TemplateLine(dr.Field(Of String)("ADItemPath"), CType(dr.Field(Of Integer)("ADItemTypeSys"), GlobalLibrary.Global.ADItemType)))
        Next

        TemplateHeader.LoadTemplate = False
    End Sub

    ''' <summary>
    ''' Runs the whole sync synchronously on the caller's thread. Any exception before logging is
    ''' stored in LastError and marks the run Failed. SaveLog and the completion events still run
    ''' afterwards, and InternalOnProgress is always reset at the end.
    ''' </summary>
    Public Sub StartSync()
        Try
            ' A second call during a run returns at once and raises no events.
            If InternalOnProgress Then
                Return
            End If

            processedUsersCount = 0
            RaiseEvent StatusInfoChanged(Me, New EventArgs(Of String)("Initializing ..."))
            RaiseEvent ProgressChanged(Me, EventArgs(Of Integer, Integer).Create(processedUsersCount, 100))
            UsersCount = -1

            InternalOnProgress = True
            lastError_Renamed = Nothing
            ' Clears any cancel left from an earlier StopSync before the new run starts.
            Cancel = False

            adItems_Renamed.Clear()
            dbItems_Renamed.Clear()
            mergedItems_Renamed.Clear()

            If Type <> SyncType.Auto Then
                start_Renamed = DateTime.Now
            End If

            If aDirectory_Renamed Is Nothing Then
                aDirectory_Renamed = New AD
            End If

            ' OrganizationSys must already be positive, because every template and contact query
            ' is keyed on it.
            If TemplateHeader.OrganizationSys <= 0 Then
                Throw New ADException("Failed to load template, invalid organization.")
            End If

            ' Auto runs always reload the template; Manual runs reload it only when LoadTemplate
            ' is True.
            If Type = SyncType.Auto OrElse TemplateHeader.LoadTemplate Then
                LoadFilterTemplate()
            End If

            ' Uses the license key from the header that was just loaded and stores the IMaxUsers
            ' value of the validation result.
            TemplateHeader.MaxUsers = DACommon.CommonDataAccess.ValidateKeyEx(TemplateHeader.LicenseKey, TemplateHeader.OrganizationSys, TemplateHeader.PrimaryOrganizationSys).IMaxUsers

            If TemplateHeader.Intranet = 0 Then
                Throw New ADException("This tool is for Customer-Hosted version only.")
            End If

            ' Initializes the directory from Settings only once, so Settings must be set before
            ' the first run.
            If Not aDirectory_Renamed.Initialized Then
                aDirectory_Renamed.Initialize(Settings.ADServer, Settings.ADDomainName, Settings.ADUsername, Settings.ADPassword)
            End If

            ' This check runs after Initialize, so it also catches an Initialize that leaves the
            ' directory uninitialized.
            If ADirectory Is Nothing OrElse (Not ADirectory.Initialized) Then
                Throw New ADException("You must login first to the Active Directory.")
            End If

            LoadADUsers()
            LoadDBUsers()
            RaiseEvent StatusInfoChanged(Me, New EventArgs(Of String)("Analyzing ..."))
            ' Both lists are sorted with SyncUser's own ordering before Analyze. The loops below
            ' read the B-side unmatched and matched lists at the same index as the A side, so
            ' those pairs must line up by position.
            Dim comparer As New Compare2Lists(Of SyncUser)
            adItems_Renamed.Sort()
            dbItems_Renamed.Sort()
            comparer.Analyze(adItems_Renamed, dbItems_Renamed)
            mergedItems_Renamed.Clear()

            Dim item As SyncUser
            Dim I As Integer
            ' Users found only in the database pass through unchanged, except that a NotProcessed
            ' user with IsAddedByAD = 1 becomes AddedByAD.
            For Each item In comparer.NewListB
                If item.Action = DACommon.LogLineType.NotProcessed AndAlso item.IsAddedByAD = 1 Then
                    item.Action = DACommon.LogLineType.AddedByAD
                End If
                mergedItems_Renamed.Add(item)
            Next

            ' For each paired user, the database ids are copied onto the AD user so its sync
            ' targets the existing record. Enabled users become Modified; disabled users become
            ' AddedByAD if IsAddedByAD = 1, and otherwise Skipped with a reason. Users already
            ' Skipped by the email check keep that action.
            I = 0
            For Each item In comparer.UnmatchedListA
                item.IsAddedByAD = comparer.UnmatchedListB.Item(I).IsAddedByAD
                item.UserSys = comparer.UnmatchedListB.Item(I).UserSys
                item.ContactSys = comparer.UnmatchedListB.Item(I).ContactSys

                If item.Action = DACommon.LogLineType.NotProcessed Then
                    If item.Enabled Then
                        item.Action = DACommon.LogLineType.Modified
                    ElseIf item.IsAddedByAD = 1 Then
                        item.Action = DACommon.LogLineType.AddedByAD
                    Else
                        item.Action = DACommon.LogLineType.Skipped
                        item.LastError = New Exception("User is disabled in the Active Directory.")
                    End If
                End If

                mergedItems_Renamed.Add(item)
                I = I + 1
            Next

            ' Users found only in AD are added when enabled and marked IsAddedByAD = 1; disabled
            ' ones are skipped.
            For Each item In comparer.NewListA
                If item.Action = DACommon.LogLineType.NotProcessed Then
                    If item.Enabled Then
                        item.IsAddedByAD = 1
                        item.Action = DACommon.LogLineType.Added
                    Else
                        item.Action = DACommon.LogLineType.Skipped
                        item.LastError = New Exception("User is disabled in the Active Directory.")
                    End If
                End If

                mergedItems_Renamed.Add(item)
            Next

            I = 0
            ' Matched users get the same id copy. Enabled users get Match and an informational
            ' LastError that says they are up to date.
            For Each item In comparer.MatchedListA
                item.IsAddedByAD = comparer.MatchedListB.Item(I).IsAddedByAD
                item.UserSys = comparer.MatchedListB.Item(I).UserSys
                item.ContactSys = comparer.MatchedListB.Item(I).ContactSys


                If item.Action = DACommon.LogLineType.NotProcessed Then
                    If item.Enabled Then
                        item.Action = DACommon.LogLineType.Match
                        item.LastError = New Exception("User is up to date.")
                    ElseIf item.IsAddedByAD = 1 Then
                        item.Action = DACommon.LogLineType.AddedByAD
                    Else
                        item.Action = DACommon.LogLineType.Skipped
                        item.LastError = New Exception("User is disabled in the Active Directory.")
                    End If
                End If

                mergedItems_Renamed.Add(item)
                I = I + 1
            Next


            ' SetMaxThreads changes the limit for the whole process's pool, and its Boolean result
            ' is ignored. A MaxThreads of 1 or less runs every user one after another on this
            ' thread.
            If settings_Renamed.MaxThreads > 1 Then
                Threading.ThreadPool.SetMaxThreads(settings_Renamed.MaxThreads, settings_Renamed.MaxThreads)
            End If
            RaiseEvent StatusInfoChanged(Me, New EventArgs(Of String)("Synchronizing ..."))
            RaiseEvent ProgressChanged(Me, EventArgs(Of Integer, Integer).Create(processedUsersCount, mergedItems_Renamed.Count))

            ' Cancel only stops further users from being started; users already queued still run.
            For Each user As SyncUser In mergedItems_Renamed
                If cancel_Renamed Then
                    Exit For
                End If

                AddHandler user.UserSynchronized, AddressOf user_UserSynchronized

                If settings_Renamed.MaxThreads > 1 Then
                    ' Sleeps in 500 ms steps until a pool thread is free.
                    While IsThreadPoolFull
                        Threading.Thread.Sleep(500)
                    End While
                    Threading.ThreadPool.QueueUserWorkItem(AddressOf ThreadProc, user)
                Else
                    user.StartSyncUser()
                End If
            Next

            ' Waits until the whole pool is idle before the end time is stamped.
            If settings_Renamed.MaxThreads > 1 Then
                While Not IsThreadPoolFinished
                    Threading.Thread.Sleep(500)
                End While
            End If

            ' The end time is set only on this success path; a failed run keeps the previous
            ' value.
            end_Renamed = DateTime.Now

            If cancel_Renamed Then
                actionStatus_Renamed = DACommon.LogStatusType.Canceled
            Else
                actionStatus_Renamed = DACommon.LogStatusType.Completed
            End If
        Catch excp As Exception
            ' The error is kept rather than rethrown, so SaveLog can still record the Failed
            ' status.
            lastError_Renamed = excp
            actionStatus_Renamed = DACommon.LogStatusType.Failed
        End Try

        Try
            RaiseEvent StatusInfoChanged(Me, New EventArgs(Of String)("Finalizing ..."))
            SaveLog()
        Catch excp As Exception
            ' A failure while logging wraps the earlier run error as its inner exception, so both
            ' stay visible through LastError.
            lastError_Renamed = New Exception(excp.Message, lastError_Renamed)
            DACommon.DALogReport.WriteLine("[Unhandled Exception]: " & HelperLibrary.AdvMessageBox.PrintExceptionRec(excp), False)
        End Try

        ' If a SynchronizationCompleted handler throws, InternalOnProgress is still reset
        ' below. Manual runs rethrow to the caller; other run types only write to the
        ' log.
        Try
            RaiseEvent SynchronizationCompleted(Me, EventArgs.Empty)

            RaiseEvent StatusInfoChanged(Me, New EventArgs(Of String)("Completed."))
        Catch excp As Exception
            If type_Renamed = SyncType.Manual Then
                Throw excp
            Else
                DACommon.DALogReport.WriteLine("[Unhandled Exception]: " & HelperLibrary.AdvMessageBox.PrintExceptionRec(excp), False)
            End If
        Finally
            InternalOnProgress = False
        End Try
    End Sub

    ''' <summary>
    ''' Only sets Cancel while a run is in progress and not already cancelling. The loaders, the
    ''' dispatch loop and the flagged users stop on their own checks.
    ''' </summary>
    Public Sub StopSync()
        If InternalOnProgress Then
            If Cancel Then
                Return
            End If

            Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Collects AD users in two ways. The first binds each template line with the account
    ''' user@domain. The second searches for entries created since TemplateDate, and any such user
    ''' without a User template line gets one. When that happens, TemplateDate moves forward so the
    ''' next run only looks from here. With ADIncludeUsersWithEmail set, users without a UPN are
    ''' marked Skipped.
    ''' </summary>
    Private Sub LoadADUsers()
        Dim isAdded As Boolean = False
        Dim yesterdayDate As DateTime = DateTime.Now

        Dim UserAC As DirectoryEntry
        Dim duplicationDtSet As DataSet
        Dim ADUserName As String

        Dim UserACFound As Boolean = False
        Dim retADUserColl As ArrayList(Of SyncUser)
        Dim newUser As SyncUser

        adItems_Renamed.Clear()
        RaiseEvent StatusInfoChanged(Me, New EventArgs(Of String)("Load AD users ..."))
        ADUserName = String.Format("{0}@{1}", settings_Renamed.ADUsername, settings_Renamed.ADDomainName)

        For I As Integer = 0 To TemplateHeader.Lines.Count - 1
            If cancel_Renamed Then
                Return
            End If
            newUser = New SyncUser
            UserAC = New DirectoryEntry(TemplateHeader.Lines(I).Path, ADUserName, Settings.ADPassword)
            Try
                UserACFound = False
                ' Reading Name forces the bind. A failure is logged with the path, and that line
                ' is skipped because UserACFound stays False.
                If UserAC.Name.Length > 0 Then
                    UserACFound = True
                End If
            Catch ex As Exception
                DACommon.DALogReport.WriteLine("Unhandled Exception: " & HelperLibrary.AdvMessageBox.PrintExceptionRec(New Exception(TemplateHeader.Lines(I).Path, ex)), False)
            End Try

            If UserACFound Then
                If TemplateHeader.Lines(I).ItemType = GlobalLibrary.Global.ADItemType.User Then
                    newUser.SetValues(UserAC)
                    adItems_Renamed.Add(newUser)
                ElseIf TemplateHeader.Lines(I).ItemType = GlobalLibrary.Global.ADItemType.OU OrElse TemplateHeader.Lines(I).ItemType = GlobalLibrary.Global.ADItemType.Group Then
                    ' OU and Group lines search with the template filter, rooted at that entry.
                    retADUserColl = ADirectory.Search(TemplateHeader.Filter, Nothing, Nothing, UserAC)
                    adItems_Renamed.AddRange(retADUserColl)
                Else
                    ' An unsupported line type aborts the whole run through StartSync's catch.
                    Throw New ADException("AD entry type is not supported.")
                End If
            End If
        Next

        ' Captured before the search, so the stored TemplateDate never comes after the creation
        ' time of a user this search could have missed.
        yesterdayDate = DateTime.Now
        ' TemplateDate is converted to UTC and written as four-digit-year digits with a literal
        ' .0Z. It is joined to the template filter by an LDAP AND.
        Using ADUsersFound As SearchResultCollection = aDirectory_Renamed.Search(String.Format("(&(whenCreated>={0}){1})", TemplateHeader.TemplateDate.ToUniversalTime.ToString("yyyyMMddHHmmss'.0Z'"), TemplateHeader.Filter))

            For Each userFound As SearchResult In ADUsersFound
                If cancel_Renamed Then
                    Return
                End If

                newUser = New SyncUser
                newUser.SetValues(userFound)
                adItems_Renamed.Add(newUser)

                ' Each user found is registered as a User template line keyed by its path, unless
                ' that line already exists.
                If TemplateHeader.OrganizationSys > 0 Then
                    'Check if new users are added to the templateLine
                    Dim templateLineLinkParams As ArrayList(Of Item)
                    templateLineLinkParams = New ArrayList(Of Item)
                    templateLineLinkParams.Add(New Item("OrganizationSys", TemplateHeader.OrganizationSys))
                    templateLineLinkParams.Add(New Item("ADItemTypeSys", CInt(GlobalLibrary.Global.ADItemType.User)))
                    templateLineLinkParams.Add(New Item("ADItemPath", userFound.Path))
                    duplicationDtSet = DataAcess.GetADTemplateLine(templateLineLinkParams, True)

                    If duplicationDtSet Is Nothing Then
                        DataAcess.InsertUpdateADTemplateLine(templateLineLinkParams)
                        isAdded = True
                    End If
                End If
            Next
        End Using

        ' The header is rewritten only when at least one template line was inserted.
        If isAdded AndAlso TemplateHeader.OrganizationSys > 0 Then
            Dim templateHeaderLikParams As ArrayList(Of Item)
            templateHeaderLikParams = New ArrayList(Of Item)
            templateHeaderLikParams.Add(New Item("OrganizationSys", TemplateHeader.OrganizationSys))
            templateHeaderLikParams.Add(New Item("Filter", TemplateHeader.Filter))
            TemplateHeader.TemplateDate = yesterdayDate
            templateHeaderLikParams.Add(New Item("TemplateDate", TemplateHeader.TemplateDate))
            DataAcess.InsertUpdateADTemplateHeader(templateHeaderLikParams)
        End If

        ' The skip is set before the comparison, and StartSync only reclassifies NotProcessed
        ' users, so these users stay Skipped.
        If settings_Renamed.ADIncludeUsersWithEmail = True Then
            'add conditon for email
            For i As Integer = 0 To adItems_Renamed.Count - 1
                If adItems_Renamed(i).UserPrincipalName Is Nothing OrElse adItems_Renamed(i).UserPrincipalName.Length = 0 Then
                    adItems_Renamed(i).Action = DACommon.LogLineType.Skipped
                    adItems_Renamed(i).LastError = New ADException("User does not have Logon Account in Domain")
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Loads the organization's contacts. If the result is Nothing, the DB list stays empty and
    ''' UsersCount stays -1, so every AD user counts as new.
    ''' </summary>
    Private Sub LoadDBUsers()
        dbItems_Renamed.Clear()

        RaiseEvent StatusInfoChanged(Me, New EventArgs(Of String)("Load DB users ..."))
        Dim dtSet As DataSet

        Dim newUser As SyncUser
        Dim odLinkParams As ArrayList(Of Item)
        odLinkParams = New ArrayList(Of Item)
        odLinkParams.Add(New Item("OrganizationSys", TemplateHeader.OrganizationSys))
        dtSet = DataAcess.GetContactList(odLinkParams)

        If dtSet IsNot Nothing Then
            For Each dr As DataRow In dtSet.Tables(0).Rows
                If Cancel Then
                    Return
                End If

                newUser = New SyncUser
                newUser.SetValues(dr)
                dbItems_Renamed.Add(newUser)
            Next

            ' Reached only when the loop finishes without a cancel.
            UsersCount = dtSet.Tables(0).Rows.Count
        End If
    End Sub

    ''' <summary>
    ''' With MaxThreads above 1 this runs on pool threads, so ProgressChanged and UserSynchronized
    ''' are raised from those threads. After a cancel, no more progress is reported.
    ''' </summary>
    Private Sub user_UserSynchronized(ByVal sender As Object, ByVal e As SyncUserEventArgs)
        If cancel_Renamed Then
            Return
        End If
        Dim newCount As Integer = Threading.Interlocked.Increment(processedUsersCount)
        RaiseEvent ProgressChanged(Me, EventArgs(Of Integer, Integer).Create(newCount, mergedItems_Renamed.Count))

        'Notify subscribers
        RaiseEvent UserSynchronized(Me, e)
    End Sub

    ''' <summary>
    ''' The header records the organization name, the final status, the error text and a
    ''' "&lt;type&gt; Sync." description. Then every AD-list user writes its own log; users found
    ''' only in the database are not in that loop.
    ''' </summary>
    Public Sub SaveLog()
        If actionStatus_Renamed = DACommon.LogStatusType.NotProcessed Then
            Return
        End If

        If lastError_Renamed Is Nothing Then
            GeneralError = String.Empty
        ElseIf lastError_Renamed.StackTrace Is Nothing Then
            ' An exception with no stack trace was created but never thrown, such as a stored
            ' status message, so only its message is kept; otherwise the full recursive print is
            ' stored.
            GeneralError = lastError_Renamed.Message
        Else
            GeneralError = HelperLibrary.AdvMessageBox.PrintExceptionRec(lastError_Renamed)
        End If

        LogHeaderID = DataAcess.InsertLogHeader(TemplateHeader.OrgName, DACommon.LogHeaderType.BulkSync, ActionStatus, GeneralError, String.Format("{0} Sync.", type_Renamed), TemplateHeader.OrganizationSys)

        For Each user As SyncUser In adItems_Renamed
            user.SaveLog()
        Next
    End Sub

    ''' <summary>
    ''' The same live AD list that Items returns.
    ''' </summary>
    Public ReadOnly Property SynchronizedUsers() As ArrayList(Of SyncUser)
        Get
            Return adItems_Renamed
        End Get
    End Property
End Class
