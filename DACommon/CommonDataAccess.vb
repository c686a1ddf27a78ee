' Data-access layer that turns calls into EXEC statements for stored procedures, run through
' DataAccess.ExecuteCommand with arguments rendered inline by PrepareParameters, and maps some
' results into schedule and action objects. Logging is the stateful part. InsertLogHeader and
' InsertLogLine are gated by per-type settings and by a shared clearing counter that DeleteLog
' raises while it runs. InsertLogLine also keeps an in-memory line count per header, so a header
' that has reached 1000 lines, or was inserted a day or more earlier, is handed back as -1 and
' replaced by the header the insert returns. Each header type has its own reader-writer lock,
' taken with a 40-second timeout, which serializes that bookkeeping. Reading schedule actions may
' rewrite the stored backup command to the configured backup location, and ReportAnomaly drops
' repeats of the same exception text within a day.
Imports System.Data.Common
Imports EBLP
Imports System.Threading
Imports System.IO
Imports HelperLibrary

Public Class CommonDataAccess

#Region "Log Declarations"

    ''' <summary>
    ''' Guards clearingDBLog. Both are Shared, so the clearing state spans every instance of this
    ''' class in the process. Recursion is allowed so a thread already holding the write lock can
    ''' still read IsClearingDBLog.
    ''' </summary>
    Protected Shared clearingDBLogLock As New ReaderWriterLockSlim(System.Threading.LockRecursionPolicy.SupportsRecursion)

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42353 ' Function 'IsClearingDBLog' is declared 'As Boolean', but not all code paths return a value.

    ''' <summary>
    ''' True while at least one BeginClearingDBLog has not been matched by EndClearingDBLog; the log
    ''' inserts check it and return -1 instead of writing.
    ''' </summary>
    Public Shared ReadOnly Property IsClearingDBLog() As Boolean
        Get
            clearingDBLogLock.EnterReadLock()

            Try

                Return clearingDBLog > 0

            Finally

                clearingDBLogLock.ExitReadLock()

            End Try

        End Get

    End Property

#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42353 ' Function 'IsClearingDBLog' is declared 'As Boolean', but not all code paths return a value.

    ''' <summary>
    ''' A nesting counter rather than a flag, so two overlapping deletes keep logging suspended
    ''' until both have ended.
    ''' </summary>
    Protected Shared clearingDBLog As Integer = 0

    Public Shared Sub EndClearingDBLog()

        clearingDBLogLock.EnterWriteLock()

        Try

            ' Clamped at zero. If an unmatched End drove the counter negative, a later Begin would
            ' only bring it back to zero and logging would not be suspended.
            If clearingDBLog > 0 Then
                clearingDBLog -= 1
            End If

        Finally

            clearingDBLogLock.ExitWriteLock()

        End Try

    End Sub

    Public Shared Sub BeginClearingDBLog()

        clearingDBLogLock.EnterWriteLock()

        Try

            ' Saturates at Integer.MaxValue instead of overflowing, which would raise an
            ' OverflowException under Visual Basic's default checked integer arithmetic.
            If clearingDBLog < Integer.MaxValue Then
                clearingDBLog += 1
            End If

        Finally

            clearingDBLogLock.ExitWriteLock()

        End Try

    End Sub

    ''' <summary>
    ''' Maps a header id to its LogTracking (line count and insertion date) for headers this
    ''' instance writes lines to; only ValidateAndIncrementLogHeaderSys reads and updates it.
    ''' </summary>
    Protected CachedLogHeader As New MapArrayListSlim(Of Integer, LogTracking)(True, 40000)

    ''' <summary>
    ''' This method checks if a headerSys expired
    ''' </summary>
    ''' <param name="headerSys"> value to be validated, if the value is not valid, it will be set to -1.</param>
    ''' <param name="increment">Increment the log line counter</param>
    ''' <returns>The number of log items left to log for the current Log Header.</returns>
    Protected Function ValidateAndIncrementLogHeaderSys(ByRef headerSys As Integer, ByVal increment As Boolean) As Integer

        ' Zero or negative means there is no header yet, or one was already rejected. There is
        ' nothing to track, so the full budget of 1000 is reported and headerSys is left unchanged
        ' for the insert procedure.
        If headerSys <= 0 Then
            Return 1000
        End If

        ' A miss means this is the first line this instance has seen for the header, for example
        ' one just returned by the insert procedure.
        Dim hdr As MapItem(Of Integer, LogTracking) = CachedLogHeader.Item(headerSys, True)

        If hdr Is Nothing Then

            ' Seeds the tracking entry with 1 when this call counts a line and with 0 when it only
            ' registers the id.
            hdr = New MapItem(Of Integer, LogTracking)(headerSys, New LogTracking(If(increment, 1, 0)))

            CachedLogHeader.BinaryAdd(hdr)

            ' Eviction only removes ids that were queued in FullLogHeader because they were found
            ' full or stale. The cache can therefore stay above 1000 entries while that queue is
            ' empty, and ids that were never queued are not removed here.
            While CachedLogHeader.Count > 1000 AndAlso FullLogHeader.Count > 0

                ' Entries are Integer?, so a Nothing entry is skipped by the check below instead
                ' of being passed to Remove.
                Dim hdrSys As Integer? = FullLogHeader.Dequeue()

                If hdrSys IsNot Nothing Then
                    CachedLogHeader.Remove(hdrSys.Value)
                End If

            End While

        Else

            ' A header is retired once it holds 1000 counted lines or was inserted a day or more
            ' before today. Its id is queued for eviction and headerSys becomes -1, so the insert
            ' is not sent the old header. For example, a count of 1000 retires the header even if
            ' it was inserted today.
            If hdr.Value.Count >= 1000 OrElse
                Date.Today.Subtract(hdr.Value.DateInserted).TotalDays >= 1 Then
                FullLogHeader.Enqueue(headerSys)
                headerSys = -1
            Else
                ' Counting happens only while the header is still accepted, so a retired header's
                ' count stays at its final value.
                If increment Then
                    hdr.Value.Count += 1
                End If
            End If

        End If

        ' A retired header reports 1000 instead of its own remainder. hdr still points at the old
        ' entry, so falling through would return 1000 - 1000 = 0 or less.
        If headerSys = -1 Then
            Return 1000
        End If

        ' Returns the number of lines left for the header. For example, a count of 995 after this
        ' increment returns 5. InsertLogLine keeps its lock held whenever this value drops below
        ' 20.
        Return 1000 - hdr.Value.Count

    End Function

    Public Function GetLogLineType(Optional ByVal enforceOnline As Boolean = False) As DataSet
        ' Type lookups default enforceOnline to False, while the header and line reads below
        ' default to True; the flag is passed straight to DataAccess.ExecuteCommand.
        Return DataAccess.ExecuteCommand("EXEC dbo.GetLogLineType ", False, enforceOnline)
    End Function

    Public Function GetLogStatusType(Optional ByVal enforceOnline As Boolean = False) As DataSet
        Return DataAccess.ExecuteCommand("EXEC dbo.GetLogStatusType ", False, enforceOnline)
    End Function

    Public Function GetLogHeaderType(ByVal Parameters As ArrayList(Of Item), Optional ByVal enforceOnline As Boolean = False) As DataSet
        Return DataAccess.ExecuteCommand("EXEC dbo.GetLogHeaderType " & PrepareParameters(Parameters), False, enforceOnline)
    End Function

    ''' <summary>
    ''' A first-in, first-out queue of header ids that ValidateAndIncrementLogHeaderSys found full
    ''' or stale. The eviction loop drains it to remove those ids from CachedLogHeader.
    ''' </summary>
    Protected FullLogHeader As New ArrayListSlim(Of Nullable(Of Integer))(True, 40000)

    Public Function GetLogHeader(ByVal Parameters As ArrayList(Of Item), Optional ByVal enforceOnline As Boolean = True) As DataSet
        Return DataAccess.ExecuteCommand("EXEC dbo.GetLogHeader " & PrepareParameters(Parameters), False, enforceOnline)
    End Function

    Public Function GetLogLine(ByVal Parameters As ArrayList(Of Item), Optional ByVal enforceOnline As Boolean = True) As DataSet
        Return DataAccess.ExecuteCommand("EXEC dbo.GetLogLine " & PrepareParameters(Parameters), False, enforceOnline)
    End Function

    Public Function DeleteLog(ByVal Parameters As ArrayList(Of Item)) As DataSet

        Try
            ' The clearing counter is raised before the delete and lowered in Finally even if the
            ' command throws. While the delete runs, log inserts on any thread return -1 instead
            ' of writing.
            BeginClearingDBLog()
            Return DataAccess.ExecuteCommand("EXEC dbo.DeleteLog " & PrepareParameters(Parameters))
        Finally
            EndClearingDBLog()
        End Try

    End Function

    Public Function InsertLogHeader(ByVal Parameters As ArrayList(Of Item)) As DataSet
        ' The raw form runs the procedure with whatever parameters are supplied; the typed
        ' overload below reads the new header id from its result.
        Return DataAccess.ExecuteCommand("EXEC dbo.InsertLogHeader " & PrepareParameters(Parameters))
    End Function

#End Region

#Region "Log Header"

    Public Function InsertLogHeader(ByVal headerName As String, ByVal headerType As LogHeaderType, ByVal statusType As LogStatusType,
                             ByVal message As String, Optional ByVal details As String = Nothing, Optional ByVal detailsSys As Integer = 0) As Integer
        ' Each header type has its own enable setting. A disabled type, or a log clear in
        ' progress, returns -1 without touching the database. Types with no setting listed here
        ' pass this gate whenever no clear is running.
        If headerType = LogHeaderType.ADSynchronization AndAlso
            Not Settings.LogADSynchronizationEnabled Then
            Return -1
        ElseIf headerType = LogHeaderType.Schedule AndAlso
            Not Settings.LogScheduleEnabled Then
            Return -1
        ElseIf headerType = LogHeaderType.Chat AndAlso
            Not Settings.LogChatEnabled Then
            Return -1
        ElseIf headerType = LogHeaderType.EDISite AndAlso
            Not Settings.LogEDISiteEnabled Then
            Return -1
        ElseIf headerType = LogHeaderType.Security AndAlso
            Not Settings.LogSecurityEnabled Then
            Return -1
        ElseIf headerType = LogHeaderType.Print AndAlso
          Not Settings.LogPrintEnabled Then
            Return -1
        ElseIf headerType = LogHeaderType.TAPI AndAlso
          Not Settings.LogTAPIEnabled Then
            Return -1
        ElseIf headerType = LogHeaderType.Email AndAlso
          Not Settings.LogEmailEnabled Then
            Return -1
        ElseIf headerType = LogHeaderType.ScheduledImport AndAlso
            Not Settings.LogContImportSiteEnabled Then
            Return -1
        ElseIf headerType = LogHeaderType.RealTimeImport AndAlso
            Not Settings.LogRealTimeImport Then
            Return -1
        ElseIf headerType = LogHeaderType.EXSynchronization AndAlso
            Not Settings.LogEXSynchronizationEnabled Then
            Return -1
        ElseIf IsClearingDBLog Then
            Return -1
        End If

        Dim lstParameters As New ArrayList(Of Item)
        Dim headerSys As Integer

        lstParameters.Add(New Item("LogHeaderName", headerName))
        lstParameters.Add(New Item("LogHeaderTypeSys", CInt(headerType)))
        lstParameters.Add(New Item("LogStatusTypeSys", CInt(statusType)))
        ' Runtime comes from the client's local clock and is sent through PrepareParameters as a
        ' yyyy-MM-dd HH:mm:ss literal, so fractions of a second are dropped.
        lstParameters.Add(New Item("Runtime", Date.Now))
        ' Message and Details are left out of the argument list when Nothing, rather than sent as
        ' NULL. DetailsSys is likewise sent only when it is positive.
        If message IsNot Nothing Then
            lstParameters.Add(New Item("Message", message))
        End If
        If details IsNot Nothing Then
            lstParameters.Add(New Item("Details", details))
        End If
        If detailsSys > 0 Then
            lstParameters.Add(New Item("DetailsSys", detailsSys))
        End If

        Dim ds As DataSet

        ds = InsertLogHeader(lstParameters)
        ' The new header id is the first column of the first row. An empty result raises an
        ' exception here rather than returning -1.
        headerSys = ds.Tables(0).Rows(0).Field(Of Integer)(0)

        Return headerSys

    End Function

    Public Function InsertLogHeader(ByVal headerName As String, ByVal headerType As LogHeaderType, ByVal statusType As LogStatusType,
                                    ByVal message As Exception, Optional ByVal details As String = Nothing, Optional ByVal detailsSys As Integer = 0) As Integer
        ' AdvMessageBox.PrintExceptionRec flattens the exception to text, then the string overload
        ' applies the same gating.
        Return InsertLogHeader(headerName, headerType, statusType, AdvMessageBox.PrintExceptionRec(message), details, detailsSys)
    End Function

#End Region

#Region "Log Line"
    ''' <summary>
    ''' This raw insert is Protected; callers go through the public overloads, which handle header
    ''' rollover and the per-type lock.
    ''' </summary>
    Protected Function InsertLogLine(ByVal Parameters As ArrayList(Of Item)) As DataSet
        Return DataAccess.ExecuteCommand("EXEC dbo.InsertLogLine " & PrepareParameters(Parameters))
    End Function

    ''' <summary>
    ''' There is one write lock per header type. Line inserts of different types do not contend for
    ''' the same lock, while inserts of the same type are serialized through the header bookkeeping.
    ''' Recursion support lets the same thread re-enter.
    ''' </summary>
    Protected adSyncLock As New ReaderWriterLockSlim(LockRecursionPolicy.SupportsRecursion)
    Protected exSyncLock As New ReaderWriterLockSlim(LockRecursionPolicy.SupportsRecursion)
    Protected chatLock As New ReaderWriterLockSlim(LockRecursionPolicy.SupportsRecursion)
    Protected ediLock As New ReaderWriterLockSlim(LockRecursionPolicy.SupportsRecursion)
    Protected emailLock As New ReaderWriterLockSlim(LockRecursionPolicy.SupportsRecursion)
    Protected printLock As New ReaderWriterLockSlim(LockRecursionPolicy.SupportsRecursion)
    Protected scheduleLock As New ReaderWriterLockSlim(LockRecursionPolicy.SupportsRecursion)
    Protected securityLock As New ReaderWriterLockSlim(LockRecursionPolicy.SupportsRecursion)
    Protected tapiLock As New ReaderWriterLockSlim(LockRecursionPolicy.SupportsRecursion)
    Protected contImportLock As New ReaderWriterLockSlim(LockRecursionPolicy.SupportsRecursion)
    Protected realLock As New ReaderWriterLockSlim(LockRecursionPolicy.SupportsRecursion)

    Protected Function TryEnterLogLock(ByVal headerType As LogHeaderType) As Boolean

        ' Waits up to 40000 ms for the type's write lock and returns False on timeout. Any header
        ' type without a lock here throws NotSupportedException, so every type that passes the
        ' settings gate in InsertLogLine must also appear in this method and in ExitLogLock.
        If headerType = LogHeaderType.ADSynchronization Then
            Return adSyncLock.TryEnterWriteLock(40000)
        ElseIf headerType = LogHeaderType.EXSynchronization Then
            Return exSyncLock.TryEnterWriteLock(40000)
        ElseIf headerType = LogHeaderType.Chat Then
            Return chatLock.TryEnterWriteLock(40000)
        ElseIf headerType = LogHeaderType.EDISite Then
            Return ediLock.TryEnterWriteLock(40000)
        ElseIf headerType = LogHeaderType.Email Then
            Return emailLock.TryEnterWriteLock(40000)
        ElseIf headerType = LogHeaderType.Print Then
            Return printLock.TryEnterWriteLock(40000)
        ElseIf headerType = LogHeaderType.Schedule Then
            Return scheduleLock.TryEnterWriteLock(40000)
        ElseIf headerType = LogHeaderType.Security Then
            Return securityLock.TryEnterWriteLock(40000)
        ElseIf headerType = LogHeaderType.TAPI Then
            Return tapiLock.TryEnterWriteLock(40000)
        ElseIf headerType = LogHeaderType.ScheduledImport Then
            Return contImportLock.TryEnterWriteLock(40000)
        ElseIf headerType = LogHeaderType.RealTimeImport Then
            Return realLock.TryEnterWriteLock(40000)
        Else
            Throw New NotSupportedException("Invalid HeaderType= " & headerType.ToString)
        End If

    End Function

    Protected Sub ExitLogLock(ByVal headerType As LogHeaderType)

        ' Must mirror TryEnterLogLock exactly: calling ExitWriteLock on a lock the thread does not
        ' hold makes ReaderWriterLockSlim throw SynchronizationLockException.
        If headerType = LogHeaderType.ADSynchronization Then
            adSyncLock.ExitWriteLock()
        ElseIf headerType = LogHeaderType.EXSynchronization Then
            exSyncLock.ExitWriteLock()
        ElseIf headerType = LogHeaderType.Chat Then
            chatLock.ExitWriteLock()
        ElseIf headerType = LogHeaderType.EDISite Then
            ediLock.ExitWriteLock()
        ElseIf headerType = LogHeaderType.Email Then
            emailLock.ExitWriteLock()
        ElseIf headerType = LogHeaderType.Print Then
            printLock.ExitWriteLock()
        ElseIf headerType = LogHeaderType.Schedule Then
            scheduleLock.ExitWriteLock()
        ElseIf headerType = LogHeaderType.Security Then
            securityLock.ExitWriteLock()
        ElseIf headerType = LogHeaderType.TAPI Then
            tapiLock.ExitWriteLock()
        ElseIf headerType = LogHeaderType.ScheduledImport Then
            contImportLock.ExitWriteLock()
        ElseIf headerType = LogHeaderType.RealTimeImport Then
            realLock.ExitWriteLock()
        Else
            Throw New NotSupportedException("Invalid HeaderType= " & headerType.ToString)
        End If

    End Sub

    Public Function InsertLogLine(ByRef headerSys As Integer, ByVal lineName As String, ByVal lineType As LogLineType,
                                  ByVal statusType As LogStatusType, ByVal message As String, ByVal details As String, ByVal detailsSys As Integer,
                                  ByVal headerName As String, ByVal headerType As LogHeaderType, ByVal headerStatusType As LogStatusType,
                                  ByVal headerMessage As String, Optional ByVal headerDetails As String = Nothing) As Integer

        ' Uses the same per-type and clearing gate as InsertLogHeader. A return of -1 means no
        ' line was written, and headerSys is left untouched.
        If headerType = LogHeaderType.ADSynchronization AndAlso
            Not Settings.LogADSynchronizationEnabled Then
            Return -1
        ElseIf headerType = LogHeaderType.Schedule AndAlso
            Not Settings.LogScheduleEnabled Then
            Return -1
        ElseIf headerType = LogHeaderType.Chat AndAlso
            Not Settings.LogChatEnabled Then
            Return -1
        ElseIf headerType = LogHeaderType.EDISite AndAlso
            Not Settings.LogEDISiteEnabled Then
            Return -1
        ElseIf headerType = LogHeaderType.Security AndAlso
            Not Settings.LogSecurityEnabled Then
            Return -1
        ElseIf headerType = LogHeaderType.Print AndAlso
          Not Settings.LogPrintEnabled Then
            Return -1
        ElseIf headerType = LogHeaderType.TAPI AndAlso
          Not Settings.LogTAPIEnabled Then
            Return -1
        ElseIf headerType = LogHeaderType.Email AndAlso
          Not Settings.LogEmailEnabled Then
            Return -1
        ElseIf headerType = LogHeaderType.ScheduledImport AndAlso
            Not Settings.LogContImportSiteEnabled Then
            Return -1
        ElseIf headerType = LogHeaderType.RealTimeImport AndAlso
            Not Settings.LogRealTimeImport Then
            Return -1
        ElseIf headerType = LogHeaderType.EXSynchronization AndAlso
            Not Settings.LogEXSynchronizationEnabled Then
            Return -1
        ElseIf IsClearingDBLog Then
            Return -1
        End If

        Dim lstParameters As New ArrayList(Of Item)
        Dim lineSys As Integer = -1
        Dim lineResult As DataSet
        ' Starts as True so the final Finally does not exit a lock that was never acquired when
        ' TryEnterLogLock times out.
        Dim isLockReleased As Boolean = True
        ' Defaults to the full budget, so if validation throws for a positive headerSys, the inner
        ' Finally still sees 1000 >= 20 and releases the lock.
        Dim valCount As Integer = 1000
        Dim currentHeaderSys As Integer

        ' The header bookkeeping runs under the type's lock, so two threads of the same type
        ' cannot both count against the same header or both retire it.
        If Me.TryEnterLogLock(headerType) Then

            Try
                isLockReleased = False
                valCount = ValidateAndIncrementLogHeaderSys(headerSys, True)

            Finally

                ' The lock is released early only when the header is still valid and has at least
                ' 20 lines left. For a missing or just-retired header (headerSys 0 or -1), or one
                ' close to full, the lock is held through the insert. The header id the procedure
                ' returns is then registered before another thread of the same type proceeds. For
                ' example, valCount 19 keeps the lock and valCount 20 releases it.
                If headerSys > 0 AndAlso valCount >= 20 Then
                    isLockReleased = True
                    Me.ExitLogLock(headerType)
                End If

            End Try

        Else

            ' On timeout the line is still written, but headerSys is passed as it stands and the
            ' line is not counted.
            DALogReport.WriteLine("[Warning]: Timeout to validate and increment the log headerSys")

        End If

        Try

            ' headerSys may be 0 or -1 here. The header type, status, name, message and details
            ' added below go with every line, and the header id actually used is read back from
            ' the result.
            lstParameters.Add(New Item("LogHeaderSys", headerSys))
            lstParameters.Add(New Item("LogLineName", lineName))
            lstParameters.Add(New Item("LogLineTypeSys", CInt(lineType)))
            lstParameters.Add(New Item("LogStatusTypeSys", CInt(statusType)))
            lstParameters.Add(New Item("Runtime", Date.Now))
            If message IsNot Nothing Then
                lstParameters.Add(New Item("Message", message))
            End If
            If details IsNot Nothing Then
                lstParameters.Add(New Item("Details", details))
            End If
            If detailsSys > 0 Then
                lstParameters.Add(New Item("DetailsSys", detailsSys))
            End If

            'Header
            lstParameters.Add(New Item("LogHeaderTypeSys", CInt(headerType)))
            lstParameters.Add(New Item("LogHeaderStatusTypeSys", CInt(headerStatusType)))
            lstParameters.Add(New Item("LogHeaderName", headerName))
            If headerMessage IsNot Nothing Then
                lstParameters.Add(New Item("HeaderMessage", headerMessage))
            End If
            If headerDetails IsNot Nothing Then
                lstParameters.Add(New Item("HeaderDetails", headerDetails))
            End If

            ' Runs EXEC dbo.InsertLogLine through the Protected overload with the line and header
            ' arguments combined.
            lineResult = InsertLogLine(lstParameters)

            If lineResult IsNot Nothing Then

                ' The LogHeaderSys column gives the header the line actually went to. When it
                ' differs from what was sent, it is registered in the cache with this first line
                ' counted.
                currentHeaderSys = lineResult.Tables(0).Rows(0).Field(Of Integer)("LogHeaderSys")

                If currentHeaderSys <> headerSys Then
                    ValidateAndIncrementLogHeaderSys(currentHeaderSys, True)
                End If

                ' Written back through ByRef, so a caller that reuses its variable sends the
                ' current header on its next call and follows rollovers without tracking them
                ' itself.
                headerSys = currentHeaderSys

                ' The new line id is the first column of the same row; lineSys stays -1 when the
                ' procedure returns no DataSet.
                lineSys = lineResult.Tables(0).Rows(0).Field(Of Integer)(0)

            End If

        Finally

            ' Releases a lock that was held through the insert, whether the insert succeeded or
            ' threw.
            If Not isLockReleased Then
                ExitLogLock(headerType)
            End If

        End Try

        Return lineSys

    End Function

    Public Function InsertLogLine(ByRef headerSys As Integer, ByVal lineName As String, ByVal lineType As LogLineType,
                        ByVal statusType As LogStatusType, ByVal message As Exception, ByVal details As String, ByVal detailsSys As Integer,
                        ByVal headerName As String, ByVal headerType As LogHeaderType, ByVal headerStatusType As LogStatusType,
                        ByVal headerMessage As String, Optional ByVal headerDetails As String = Nothing) As Integer
        ' The Exception overloads flatten the line message and/or the header message with
        ' AdvMessageBox.PrintExceptionRec and forward to the string overload, so gating, locking
        ' and header rollover behave the same.
        Return InsertLogLine(headerSys, lineName, lineType, statusType, AdvMessageBox.PrintExceptionRec(message), details, detailsSys,
                                      headerName, headerType, headerStatusType, headerMessage, headerDetails)
    End Function

    Public Function InsertLogLine(ByRef headerSys As Integer, ByVal lineName As String, ByVal lineType As LogLineType,
                        ByVal statusType As LogStatusType, ByVal message As Exception, ByVal details As String, ByVal detailsSys As Integer,
                        ByVal headerName As String, ByVal headerType As LogHeaderType, ByVal headerStatusType As LogStatusType,
                        ByVal headerMessage As Exception, Optional ByVal headerDetails As String = Nothing) As Integer
        Return InsertLogLine(headerSys, lineName, lineType, statusType, AdvMessageBox.PrintExceptionRec(message), details, detailsSys,
                                      headerName, headerType, headerStatusType, AdvMessageBox.PrintExceptionRec(headerMessage), headerDetails)
    End Function

    Public Function InsertLogLine(ByRef headerSys As Integer, ByVal lineName As String, ByVal lineType As LogLineType,
                        ByVal statusType As LogStatusType, ByVal message As String, ByVal details As String, ByVal detailsSys As Integer,
                        ByVal headerName As String, ByVal headerType As LogHeaderType, ByVal headerStatusType As LogStatusType,
                        ByVal headerMessage As Exception, Optional ByVal headerDetails As String = Nothing) As Integer
        Return InsertLogLine(headerSys, lineName, lineType, statusType, message, details, detailsSys,
                                      headerName, headerType, headerStatusType, AdvMessageBox.PrintExceptionRec(headerMessage), headerDetails)
    End Function

#End Region

    ''' <summary>
    ''' Zero doubles as "not set", so a server genuinely at offset zero cannot be told apart and
    ''' falls back to the client offset.
    ''' </summary>
    Private serverTimeZoneOffsetValue As TimeSpan = TimeSpan.Zero

    Public ReadOnly Property ServerTimeZoneOffset() As TimeSpan
        Get

            If serverTimeZoneOffsetValue = TimeSpan.Zero Then
                Return ClientTimeZoneOffset
            Else
                Return serverTimeZoneOffsetValue
            End If

        End Get
    End Property


    ''' <summary>
    ''' Computes the local machine's offset with GetTimeZoneInformation. The bias is in minutes such
    ''' that UTC equals local time plus bias, so the span is positive west of UTC. For example, a
    ''' zone five hours behind UTC gives bias 300, i.e. 5 hours; during daylight time a daylightBias
    ''' of -60 makes it 240, i.e. 4 hours.
    ''' </summary>
    Public ReadOnly Property ClientTimeZoneOffset() As TimeSpan
        Get

            Dim objTZI As New TimeZoneInformation
            Dim retVal As Int32

            ' The return code, not the structure, says whether daylight time is in force now. Any
            ' other code, including failure, falls back to the standard bias.
            retVal = Kernel32.GetTimeZoneInformation(objTZI)

            If retVal = TimeZoneInformation.TIME_ZONE_ID_DAYLIGHT Then
                Return New TimeSpan(0, (objTZI.bias + objTZI.daylightBias), 0)
            Else
                Return New TimeSpan(0, objTZI.bias, 0)
            End If

        End Get
    End Property

    ''' <summary>
    ''' Shared version of ClientTimeZoneOffset for callers without an instance; it computes the same
    ''' value the same way.
    ''' </summary>
    Public Shared ReadOnly Property ClientTimeZoneOffsetShared() As TimeSpan
        Get

            Dim objTZI As New TimeZoneInformation
            Dim retVal As Int32

            retVal = Kernel32.GetTimeZoneInformation(objTZI)

            If retVal = TimeZoneInformation.TIME_ZONE_ID_DAYLIGHT Then
                Return New TimeSpan(0, (objTZI.bias + objTZI.daylightBias), 0)
            Else
                Return New TimeSpan(0, objTZI.bias, 0)
            End If

        End Get
    End Property

    Public Function DateOffset(ByVal dt As Date, ByVal Inverse As Boolean) As DateTime

        ' Rebuilding the value from Ticks drops the DateTimeKind, so the result is always
        ' Unspecified whatever kind the input had.
        Dim sdt As Date = New Date(dt.Ticks)

        ' Offsets are UTC minus local, so adding server minus client turns a server-local time
        ' into client-local time, and Inverse does the reverse. For example, with a server offset
        ' of 5 hours and a client offset of 8 hours, 12:00 becomes 09:00, and Inverse turns 09:00
        ' back into 12:00. When no server offset is set, both offsets are equal and the time is
        ' unchanged.
        If Inverse Then
            sdt = sdt.Add(ClientTimeZoneOffset - ServerTimeZoneOffset)
        Else
            sdt = sdt.Add(ServerTimeZoneOffset - ClientTimeZoneOffset)
        End If

        Return sdt

    End Function

    Public Function DateOffsetObj(ByVal dt As Object, ByVal Inverse As Boolean) As Object
        ' Nothing and DBNull pass through unchanged, so this can be applied directly to raw
        ' DataRow values.
        If dt Is Nothing OrElse TypeOf (dt) Is DBNull Then
            Return dt
        End If

        If TypeOf (dt) Is String Then
            Dim sdt As String
            Dim isShortTime As Boolean

            sdt = Convert.ToString(dt)
            If sdt.Length = 0 Then
                Return sdt
            ElseIf sdt.Length <= Date.Now.ToShortTimeString.Length Then
                isShortTime = True
                sdt = Date.Now.ToShortDateString & " " & sdt
            Else
                isShortTime = False
            End If

            Dim dter As Date

            Try

                ' An ISO-style value with a T separator and at least 25 characters (a zone offset
                ' or a long fraction) is cut to its first 19 characters, yyyy-MM-dd HH:mm:ss with
                ' a space. Any zone suffix is discarded rather than applied.
                If sdt.Contains("T") AndAlso sdt.Length >= 25 Then
                    sdt = sdt.Substring(0, 19)
                    sdt = sdt.Replace("T"c, " "c)
                End If

                ' Convert.ToDateTime parses with the current culture. A first failure gets one
                ' retry after CorrectingDateTime, and a second failure yields an empty string
                ' instead of an exception.
                dter = DateOffset(Convert.ToDateTime(sdt), Inverse)
            Catch ex As Exception
                Try

                    sdt = CorrectingDateTime(sdt)
                    dter = DateOffset(Convert.ToDateTime(sdt), Inverse)

                Catch ex2 As Exception
                    sdt = ""
                    Return sdt
                End Try
            End Try

            If isShortTime Then
                Return dter.ToShortTimeString
            Else
                ' Full values come back as text in the current culture's default format, not in
                ' the format of the input.
                Return dter.ToString
            End If
        ElseIf TypeOf (dt) Is Date Then
            Dim dtr As Date = Convert.ToDateTime(dt)
            Return DateOffset(dtr, Inverse)
        Else

            ' Any other type goes through Convert.ToDateTime, which throws for values it cannot
            ' convert; unlike the string branch, there is no fallback.
            Return DateOffset(Convert.ToDateTime(dt), Inverse)

        End If
    End Function

    ''' <summary>
    ''' Appends :00 when the text splits into exactly four pieces on space, slash, backslash, colon
    ''' and hyphen, i.e. when the seconds appear to be missing. For example, 3/4 9:15 splits into 3,
    ''' 4, 9 and 15 and becomes 3/4 9:15:00. Any other piece count returns the text unchanged.
    ''' </summary>
    Public Shared Function CorrectingDateTime(ByVal dt As String) As String

        Dim sdt As String = dt

        Dim ssh() As String = sdt.Split(" "c, "/"c, "\"c, ":"c, "-"c)

        If ssh.Length = 4 Then
            Return dt & ":00"
        Else
            Return dt
        End If

    End Function

    ''' <summary>
    ''' Has three distinct outcomes besides a valid index: a blank name throws, -2 means no DataSet
    ''' or no tables, and -1 means the first table lacks the column. Otherwise it returns the
    ''' zero-based index. Only the first table is searched.
    ''' </summary>
    Public Shared Function GetColumnIndex(ByVal ds As DataSet, ByVal col As String) As Integer
        If col Is Nothing OrElse col.Length = 0 Then
            Throw New NullReferenceException("Invalid DataSet Column Name.")
        ElseIf ds Is Nothing OrElse ds.Tables.Count = 0 Then
            Return -2
        End If
        Dim index As Integer = ds.Tables(0).Columns.IndexOf(col)
        If index < 0 Then
            Return -1
        Else
            Return index
        End If

    End Function

#Region "Common Schedule"

    Public Function GetDailyFrequencyType(Optional ByVal enforceOnline As Boolean = False) As DataSet
        Return DataAccess.ExecuteCommand("EXEC dbo.GetDailyFrequencyType ", False, enforceOnline)
    End Function

    Public Function GetMonthlyFrequencyType(Optional ByVal enforceOnline As Boolean = False) As DataSet
        Return DataAccess.ExecuteCommand("EXEC dbo.GetMonthlyFrequencyType ", False, enforceOnline)
    End Function

    Public Function GetRecurrentType(Optional ByVal enforceOnline As Boolean = False) As DataSet
        Return DataAccess.ExecuteCommand("EXEC dbo.GetRecurrentType ", False, enforceOnline)
    End Function

    Public Function GetSchedule(ByVal Parameters As ArrayList(Of Item), Optional ByVal enforceOnline As Boolean = True) As DataSet
        Return DataAccess.ExecuteCommand("EXEC dbo.GetSchedule " & PrepareParameters(Parameters), False, enforceOnline)
    End Function

    ''' <summary>
    ''' Loads schedule rows through GetSchedule and builds one schedule object per row from every
    ''' returned table. The class is chosen by ScheduleTypeSys and, for recurrent schedules, by
    ''' RecurringTypeSys.
    ''' </summary>
    Public Function GetScheduleEx(ByVal Parameters As ArrayList(Of Item), Optional ByVal enforceOnline As Boolean = True) As ArrayListSlim(Of ScheduleEngine.ScheduleBase)
        Dim ds As DataSet = GetSchedule(Parameters, enforceOnline)
        Dim res As New ArrayListSlim(Of ScheduleEngine.ScheduleBase)
        Dim sch As ScheduleEngine.ScheduleBase = Nothing
        Dim lstParams As New ArrayList(Of Item)
        Dim dt As Nullable(Of DateTime)

        ' The returned list has locking enabled with a 30000 ms timeout; the two action loaders
        ' below configure theirs the same way.
        res.LockEnabled = True
        res.MillisecondsTimeout = 30000

        ' A missing DataSet yields an empty list rather than Nothing.
        If ds Is Nothing Then Return res
        Dim schType As ScheduleEngine.ScheduleRecurrentType
        Dim scheduleType As ScheduleEngine.ScheduleType

        For Each table As DataTable In ds.Tables
            For Each r As DataRow In table.Rows
                scheduleType = CType(r.Field(Of Integer)("ScheduleTypeSys"), ScheduleEngine.ScheduleType)
                If scheduleType = ScheduleEngine.ScheduleType.OnStartup Then
                    sch = New ScheduleEngine.ScheduleOnStartup
                ElseIf scheduleType = ScheduleEngine.ScheduleType.RunOnce Then
                    sch = New ScheduleEngine.ScheduleRunOnce(r.Field(Of Date)("RunOnceLaunchDateTime"))
                ElseIf scheduleType = ScheduleEngine.ScheduleType.Recurrent Then
                    schType = CType(r.Field(Of Integer)("RecurringTypeSys"), ScheduleEngine.ScheduleRecurrentType)
                    If schType = ScheduleEngine.ScheduleRecurrentType.Daily Then
                        Dim durationStartDate As Date
                        Dim durationEndDate As DateTime?
                        Dim occursOnceTime As TimeSpan?
                        Dim startTime As TimeSpan?
                        Dim endTime As TimeSpan?
                        Dim recurrEveryPeriod As Integer
                        Dim dailyOccursEvery As Integer?

                        durationStartDate = r.Field(Of Date)("DurationStartDate")
                        durationEndDate = r.Field(Of DateTime?)("DurationEndDate")
                        Dim tmpdt As DateTime?

                        tmpdt = r.Field(Of DateTime?)("DailyOccursOnceTime")

                        ' Only the time of day is kept; the stored date part is just its carrier.
                        If tmpdt.HasValue Then
                            Dim nt As DateTime = r.Field(Of DateTime?)("DailyOccursOnceTime").Value
                            Dim tmpts As TimeSpan = nt.TimeOfDay
                            occursOnceTime = tmpts
                        Else
                            occursOnceTime = Nothing
                        End If

                        tmpdt = r.Field(Of DateTime?)("DailyStartTime")

                        If tmpdt.HasValue Then
                            Dim nt As DateTime = r.Field(Of DateTime?)("DailyStartTime").Value
                            Dim tmpts As TimeSpan = nt.TimeOfDay
                            startTime = tmpts
                        Else
                            startTime = Nothing
                        End If

                        tmpdt = r.Field(Of DateTime?)("DailyEndTime")

                        If tmpdt.HasValue Then
                            Dim nt As DateTime = r.Field(Of DateTime?)("DailyEndTime").Value
                            Dim tmpts As TimeSpan = nt.TimeOfDay
                            endTime = tmpts
                        Else
                            endTime = Nothing
                        End If

                        ' DailyOccursEvery may be NULL. RecursEveryPeriod and
                        ' DailyFrequencyTypeSys are read as non-nullable, so a NULL in either
                        ' throws an InvalidCastException.
                        dailyOccursEvery = r.Field(Of Integer?)("DailyOccursEvery")

                        recurrEveryPeriod = r.Field(Of Integer)("RecursEveryPeriod")

                        sch = New ScheduleEngine.ScheduleRecurrentDaily(durationStartDate, durationEndDate,
                                                                          occursOnceTime, startTime, endTime,
                                                                          dailyOccursEvery, recurrEveryPeriod,
                                                                          CType(r.Field(Of Integer)("DailyFrequencyTypeSys"),
                                                                                ScheduleEngine.ScheduleDailyFrequencyType))
                    ElseIf schType = ScheduleEngine.ScheduleRecurrentType.Weekly Then
                        ' The weekly branch reads the same duration, time-of-day and frequency
                        ' columns as the daily branch, and adds the selected day.
                        Dim durationStartDate As Date
                        Dim durationEndDate As DateTime?
                        Dim occursOnceTime As TimeSpan? = Nothing
                        Dim startTime As TimeSpan? = Nothing
                        Dim endTime As TimeSpan? = Nothing
                        Dim recurrEveryPeriod As Integer
                        Dim dailyOccursEvery As Integer? = Nothing
                        Dim selectedDayCode As Integer?
                        Dim selecteday As ScheduleEngine.ScheduleDayOfWeek = CType(0, ScheduleEngine.ScheduleDayOfWeek)

                        durationStartDate = r.Field(Of Date)("DurationStartDate")
                        durationEndDate = r.Field(Of DateTime?)("DurationEndDate")

                        Dim tmpdt As DateTime?

                        tmpdt = r.Field(Of DateTime?)("DailyOccursOnceTime")

                        If tmpdt.HasValue Then
                            Dim nt As DateTime = r.Field(Of DateTime?)("DailyOccursOnceTime").Value
                            Dim tmpts As TimeSpan = nt.TimeOfDay
                            occursOnceTime = tmpts
                        Else
                            occursOnceTime = Nothing
                        End If

                        tmpdt = r.Field(Of DateTime?)("DailyStartTime")

                        If tmpdt.HasValue Then
                            Dim nt As DateTime = r.Field(Of DateTime?)("DailyStartTime").Value
                            Dim tmpts As TimeSpan = nt.TimeOfDay
                            startTime = tmpts
                        Else
                            startTime = Nothing
                        End If

                        tmpdt = r.Field(Of DateTime?)("DailyEndTime")

                        If tmpdt.HasValue Then
                            Dim nt As DateTime = r.Field(Of DateTime?)("DailyEndTime").Value
                            Dim tmpts As TimeSpan = nt.TimeOfDay
                            endTime = tmpts
                        Else
                            endTime = Nothing
                        End If

                        dailyOccursEvery = r.Field(Of Integer?)("DailyOccursEvery")

                        recurrEveryPeriod = r.Field(Of Integer)("RecursEveryPeriod")

                        selectedDayCode = r.Field(Of Integer?)("SelectedDayCode")

                        ' A NULL SelectedDayCode becomes day value 0 of ScheduleDayOfWeek.
                        If selectedDayCode.HasValue Then
                            selecteday = CType(selectedDayCode.Value, ScheduleEngine.ScheduleDayOfWeek)
                        Else
                            selecteday = CType(0, ScheduleEngine.ScheduleDayOfWeek)
                        End If

                        sch = New ScheduleEngine.ScheduleRecurrentWeekly(durationStartDate, durationEndDate,
                                                                          occursOnceTime, startTime, endTime,
                                                                          dailyOccursEvery, recurrEveryPeriod, selecteday,
                                                                          CType(r.Field(Of Integer)("DailyFrequencyTypeSys"),
                                                                                ScheduleEngine.ScheduleDailyFrequencyType))
                    ElseIf schType = ScheduleEngine.ScheduleRecurrentType.Monthly Then
                        Dim durationStartDate As Date
                        Dim durationEndDate As DateTime?
                        Dim occursOnceTime As TimeSpan?
                        Dim startTime As TimeSpan?
                        Dim endTime As TimeSpan?
                        Dim recurrEveryPeriod As Integer
                        Dim dailyOccursEvery As Integer?
                        Dim selectedDayCode As Integer?
                        Dim selecteday As ScheduleEngine.ScheduleDayOfWeekEx = CType(0, ScheduleEngine.ScheduleDayOfWeekEx)
                        Dim monthOrder As Nullable(Of Integer)
                        Dim selMonthOrder As ScheduleEngine.ScheduleWeekOrder = CType(1, ScheduleEngine.ScheduleWeekOrder)

                        durationStartDate = r.Field(Of Date)("DurationStartDate")
                        durationEndDate = r.Field(Of DateTime?)("DurationEndDate")

                        Dim tmpdt As DateTime?

                        tmpdt = r.Field(Of DateTime?)("DailyOccursOnceTime")

                        If tmpdt.HasValue Then
                            Dim nt As DateTime = r.Field(Of DateTime?)("DailyOccursOnceTime").Value
                            Dim tmpts As TimeSpan = nt.TimeOfDay
                            occursOnceTime = tmpts
                        Else
                            occursOnceTime = Nothing
                        End If

                        tmpdt = r.Field(Of DateTime?)("DailyStartTime")

                        If tmpdt.HasValue Then
                            Dim nt As DateTime = r.Field(Of DateTime?)("DailyStartTime").Value
                            Dim tmpts As TimeSpan = nt.TimeOfDay
                            startTime = tmpts
                        Else
                            startTime = Nothing
                        End If

                        tmpdt = r.Field(Of DateTime?)("DailyEndTime")

                        If tmpdt.HasValue Then
                            Dim nt As DateTime = r.Field(Of DateTime?)("DailyEndTime").Value
                            Dim tmpts As TimeSpan = nt.TimeOfDay
                            endTime = tmpts
                        Else
                            endTime = Nothing
                        End If

                        dailyOccursEvery = r.Field(Of Integer?)("DailyOccursEvery")

                        recurrEveryPeriod = r.Field(Of Integer)("RecursEveryPeriod")

                        ' When SelectedDayCode or MonthlyWeekOrderSys is NULL, the monthly
                        ' defaults of day value 0 and week order 1 are kept. MonthlyDay is passed
                        ' through as nullable.
                        selectedDayCode = r.Field(Of Integer?)("SelectedDayCode")

                        If selectedDayCode.HasValue Then
                            selecteday = CType(selectedDayCode.Value, ScheduleEngine.ScheduleDayOfWeekEx)
                        End If

                        monthOrder = r.Field(Of Integer?)("MonthlyWeekOrderSys")

                        If monthOrder.HasValue Then
                            selMonthOrder = CType(monthOrder.Value, ScheduleEngine.ScheduleWeekOrder)
                        End If

                        sch = New ScheduleEngine.ScheduleRecurrentMonthly(durationStartDate, durationEndDate,
                                                                          occursOnceTime, startTime, endTime,
                                                                          dailyOccursEvery, recurrEveryPeriod, selecteday,
                                                                          r.Field(Of Integer?)("MonthlyDay"),
                                                                          CType(r.Field(Of Integer)("MonthlyFrequencyTypeSys"), ScheduleEngine.ScheduleMonthlyFrequencyType), selMonthOrder,
                                                                          CType(r.Field(Of Integer)("DailyFrequencyTypeSys"),
                                                                                ScheduleEngine.ScheduleDailyFrequencyType))
                    End If

                End If

                If sch IsNot Nothing Then

                    ' Identity, name and description are set after construction, so every schedule
                    ' class shares this mapping.
                    sch.ScheduleID = r.Field(Of Integer)("ScheduleSys")
                    sch.ScheduleName = r.Field(Of String)("ScheduleName")
                    sch.Description = r.Field(Of String)("Description")

                    ' Only the last run time is restored, as a single history entry whose start
                    ' and end are both that time.
                    dt = r.Field(Of Nullable(Of DateTime))("LastRuntime")
                    If dt.HasValue Then
                        sch.History.Add(New ScheduleEngine.ScheduleHistoryItem(dt, dt))
                    End If

                    res.BinaryAdd(sch)

                End If

            Next
        Next

        Return res

    End Function

    Public Function GetDispatchQueueScheduleAction(Optional ByVal enforceOnline As Boolean = True) As ArrayListSlim(Of ScheduleEngine.IScheduleAction)
        Dim lstparameters As New ArrayList(Of Item)
        Dim ds As DataSet
        Dim scheduleAction As DispatchQueueScheduleAction
        Dim schType As ScheduleActionType
        Dim res As New ArrayListSlim(Of ScheduleEngine.IScheduleAction)

        res.LockEnabled = True
        res.MillisecondsTimeout = 30000

        ' The filter is passed as the enum's integer value, which matches the
        ' ScheduleActionTypeSys column.
        lstparameters.Add(New Item("ScheduleActionTypeSys", CInt(ScheduleActionType.DispatchQueue)))

        ds = GetScheduleAction(lstparameters, enforceOnline)

        If ds IsNot Nothing Then
            For Each r As DataRow In ds.Tables(0).Rows
                schType = CType(r.Field(Of Integer)("ScheduleActionTypeSys"), ScheduleActionType)
                ' Each row's type is checked again, so rows of other types in the result are
                ' ignored rather than mapped as dispatch actions.
                If schType = ScheduleActionType.DispatchQueue Then
                    scheduleAction = New DispatchQueueScheduleAction
                    scheduleAction.ActionID = r.Field(Of Integer)("ScheduleActionSys")
                    scheduleAction.ActionName = r.Field(Of String)("ScheduleActionName")
                    scheduleAction.Enabled = r.Field(Of Boolean)("Enabled")
                    scheduleAction.IsBuiltIn = r.Field(Of Boolean)("IsBuiltIn")
                    ' LastRuntime and ScheduleSys are read as nullable, so a NULL stays Nothing
                    ' instead of throwing.
                    scheduleAction.LastRuntimeStamp = r.Field(Of Nullable(Of DateTime))("LastRuntime")

                    scheduleAction.ScheduleID = r.Field(Of Nullable(Of Integer))("ScheduleSys")

                    res.BinaryAdd(scheduleAction)

                End If

            Next
        End If

        Return res
    End Function
 
    Public Function GetSQLScheduleActions(Optional ByVal enforceOnline As Boolean = True) As ArrayListSlim(Of ScheduleEngine.IScheduleAction)
        Dim lstParameters As New ArrayList(Of Item)
        Dim ds As DataSet
        Dim scheduleAction As SQLScheduleAction
        Dim schType As ScheduleActionType
        Dim res As New ArrayListSlim(Of ScheduleEngine.IScheduleAction)
        res.LockEnabled = True
        res.MillisecondsTimeout = 30000


        lstParameters.Add(New Item("ScheduleActionTypeSys", CInt(ScheduleActionType.SQLCommand)))

        ds = GetScheduleAction(lstParameters, enforceOnline)

        If ds IsNot Nothing Then
            For Each r As DataRow In ds.Tables(0).Rows
                schType = CType(r.Field(Of Integer)("ScheduleActionTypeSys"), ScheduleActionType)
                If schType = ScheduleActionType.SQLCommand Then
                    ' The SQL text to run is passed to the SQLScheduleAction constructor from the
                    ' Command column.
                    scheduleAction = New SQLScheduleAction(r.Field(Of String)("Command"))

                    scheduleAction.ActionID = r.Field(Of Integer)("ScheduleActionSys")
                    scheduleAction.ActionName = r.Field(Of String)("ScheduleActionName")
                    scheduleAction.Enabled = r.Field(Of Boolean)("Enabled")
                    scheduleAction.IsBuiltIn = r.Field(Of Boolean)("IsBuiltIn")
                    scheduleAction.LastRuntimeStamp = r.Field(Of Nullable(Of DateTime))("LastRuntime")
                    ' Result sets without a DefaultTimeout column get 30. When the column exists,
                    ' a NULL is passed through as Nothing.
                    If ds.Tables(0).Columns.Contains("DefaultTimeout") Then
                        scheduleAction.DefaultTimeout = r.Field(Of Nullable(Of Integer))("DefaultTimeout")
                    Else
                        scheduleAction.DefaultTimeout = 30
                    End If

                    scheduleAction.ScheduleID = r.Field(Of Nullable(Of Integer))("ScheduleSys")

                    res.BinaryAdd(scheduleAction)

                End If

            Next
        End If

        Return res
    End Function

    Public Function GetScheduleAction(ByVal Parameters As ArrayList(Of Item), Optional ByVal enforceOnline As Boolean = True) As DataSet
        Dim ds As DataSet
        ds = DataAccess.ExecuteCommand("EXEC dbo.GetScheduleAction " & PrepareParameters(Parameters), False, enforceOnline)

        ' Every read of schedule actions may rewrite a Backup Database command, both in the
        ' database and in the returned DataSet.
        Me.ValidatedDBBackupLocation(ds)

        Return ds
    End Function

    Protected Sub ValidatedDBBackupLocation(ByRef res As DataSet)
        Dim p1 As Integer
        Dim p As Integer
        Dim cmdIndex As Integer
        Dim nameIndex As Integer
        Dim currentCommand As String
        Dim existingCommand As String
        Dim newCommand As String

        If res Is Nothing Then Return

        If res.Tables.Count = 0 Then Return
        ' Does nothing while Settings.DBBackupLocation is empty. A rewrite persisted through
        ' InsertUpdateScheduleAction clears that setting, so later calls skip this method until
        ' the setting is assigned again.
        If String.IsNullOrEmpty(Settings.DBBackupLocation) Then Return

        Dim lstParameters As New ArrayList(Of Item)
        ' The folder is created on the machine running this code. A failure comes back as an
        ' ignored return value rather than an exception.
        CreateDirectory(Settings.DBBackupLocation)
        nameIndex = res.Tables(0).Columns.IndexOf("ScheduleActionName")
        cmdIndex = res.Tables(0).Columns.IndexOf("Command")
        ' Both columns are required: without a name column nothing happens, and without a Command
        ' column the method returns.
        If nameIndex >= 0 Then
            If cmdIndex < 0 Then Return
            For Each r As DataRow In res.Tables(0).Rows
                If r.Field(Of String)(nameIndex) = "Backup Database" Then

                    currentCommand = r.Field(Of String)(cmdIndex)
                    If Not String.IsNullOrEmpty(currentCommand) Then
                        ' Locates the assignment to @BackupLocation (case-insensitive), then the
                        ' first = after it, then the first Exec after that. The text from = up to
                        ' Exec is the value being replaced.
                        p1 = currentCommand.IndexOf("SET @BackupLocation", 0, StringComparison.CurrentCultureIgnoreCase)
                        If p1 >= 0 Then
                            p1 = currentCommand.IndexOf("=", p1, StringComparison.CurrentCultureIgnoreCase)
                            If p1 >= 0 Then
                                p = currentCommand.IndexOf("Exec", p1, StringComparison.CurrentCultureIgnoreCase)
                                If p > p1 Then
                                    existingCommand = currentCommand.Substring(p1, p - p1)
                                    ' Quotes in the location are doubled to keep it one string
                                    ' literal. For example, SET @BackupLocation = 'D:\Old' Exec
                                    ' ... with the location E:\Bk becomes SET @BackupLocation =
                                    ' 'E:\Bk' , a line break, then Exec ....
                                    newCommand = String.Format("= '{0}' ", Settings.DBBackupLocation.Replace("'", "''"))
                                    If String.Compare(existingCommand, newCommand, True) <> 0 Then
                                        ' The old span is removed and the new assignment is
                                        ' inserted at the same position, followed by a line break
                                        ' so Exec stays on its own line.
                                        currentCommand = currentCommand.Remove(p1, p - p1)
                                        currentCommand = currentCommand.Insert(p1, newCommand & vbNewLine)
                                        ' The whole row is sent back through
                                        ' InsertUpdateScheduleAction so the stored command
                                        ' matches, and the in-memory row is updated too, so this
                                        ' read already returns the new text.
                                        lstParameters.Add(New Item("ScheduleActionSys", r.Item("ScheduleActionSys")))
                                        lstParameters.Add(New Item("ScheduleActionName", r.Item(nameIndex)))
                                        lstParameters.Add(New Item("Command", currentCommand))
                                        lstParameters.Add(New Item("Enabled", r.Item("Enabled")))
                                        lstParameters.Add(New Item("ScheduleSys", r.Item("ScheduleSys")))
                                        lstParameters.Add(New Item("ScheduleActionTypeSys", r.Item("ScheduleActionTypeSys")))
                                        lstParameters.Add(New Item("IsBuiltIn", r.Item("IsBuiltIn")))

                                        Me.InsertUpdateScheduleAction(lstParameters)
                                        r.Item(cmdIndex) = currentCommand
                                    End If
                                End If
                            End If
                        End If

                    End If

                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' Reports failure by returning the exception instead of throwing. Nothing means the directory
    ''' exists, was created, or no path was given.
    ''' </summary>
    Public Shared Function CreateDirectory(ByVal str As String) As Exception
        Try
            If String.IsNullOrEmpty(str) Then
                Return Nothing
            End If
            Dim dir As New IO.DirectoryInfo(str)
            If Not dir.Exists Then
                dir.Create()
            End If
        Catch ex As Exception
            Return ex
        End Try
        Return Nothing
    End Function

    Public Function GetScheduleActionType(Optional ByVal enforceOnline As Boolean = False) As DataSet
        Return DataAccess.ExecuteCommand("EXEC dbo.GetScheduleActionType ", False, enforceOnline)
    End Function

    Public Function GetScheduleHistory(ByVal Parameters As ArrayList(Of Item), Optional ByVal enforceOnline As Boolean = True) As DataSet
        Return DataAccess.ExecuteCommand("EXEC dbo.GetScheduleHistory " & PrepareParameters(Parameters), False, enforceOnline)
    End Function

    Public Function GetScheduleType(Optional ByVal enforceOnline As Boolean = False) As DataSet
        Return DataAccess.ExecuteCommand("EXEC dbo.GetScheduleType ", False, enforceOnline)
    End Function

    Public Function GetWeekDay(ByVal Parameters As ArrayList(Of Item)) As DataSet
        ' Always runs with enforceOnline set to False; there is no parameter to change it.
        Return DataAccess.ExecuteCommand("EXEC dbo.GetWeekDay " & PrepareParameters(Parameters), False, False)
    End Function

    Public Function GetWeekOrder(Optional ByVal enforceOnline As Boolean = False) As DataSet
        Return DataAccess.ExecuteCommand("EXEC dbo.GetWeekOrder ", False, enforceOnline)
    End Function

    Public Function InsertScheduleHistory(ByVal Parameters As ArrayList(Of Item)) As DataSet
        Return DataAccess.ExecuteCommand("EXEC dbo.InsertScheduleHistory " & PrepareParameters(Parameters))
    End Function

    Public Function DeleteScheduleAction(ByVal Parameters As ArrayList(Of Item)) As DataSet
        Return DataAccess.ExecuteCommand("EXEC dbo.DeleteScheduleAction " & PrepareParameters(Parameters))
    End Function

    Public Function DeleteSchedule(ByVal Parameters As ArrayList(Of Item)) As DataSet
        Return DataAccess.ExecuteCommand("EXEC dbo.DeleteSchedule " & PrepareParameters(Parameters))
    End Function

    Public Function InsertUpdateScheduleAction(ByVal Parameters As ArrayList(Of Item)) As DataSet
        Dim res As DataSet = DataAccess.ExecuteCommand("EXEC dbo.InsertUpdateScheduleAction " & PrepareParameters(Parameters))

        ' Scans the parameters for ScheduleActionName equal to Backup Database, where Item.Value
        ' holds the name and Item.Tag the value, as in PrepareParameters. When found, it clears
        ' Settings.DBBackupLocation, which stops ValidatedDBBackupLocation from running again.
        For Each o As Item In Parameters
            If String.Compare(CStr(o.Value), "ScheduleActionName", True) = 0 AndAlso String.Compare(CStr(o.Tag), "Backup Database", True) = 0 Then
                Settings.DBBackupLocation = String.Empty
            End If
        Next
        Return res
    End Function

    Public Function UpdateScheduleAction(ByVal Parameters As ArrayList(Of Item)) As DataSet
        Return DataAccess.ExecuteCommand("EXEC dbo.UpdateScheduleAction " & PrepareParameters(Parameters))
    End Function


    Public Function InsertUpdateSchedule(ByVal Parameters As ArrayList(Of Item)) As DataSet
        Return DataAccess.ExecuteCommand("EXEC dbo.InsertUpdateSchedule " & PrepareParameters(Parameters))
    End Function

#End Region

#Region "ReportAnomaly"

    ''' <summary>
    ''' The base returns an empty string, so ReportAnomaly sends only the rendered parameter list. A
    ''' subclass may override this to supply the command text placed before the parameters.
    ''' </summary>
    Protected Overridable Function GetAnomalyProcedureName() As String
        Return ""
    End Function

    Public Function GetDefaultSiteName() As String
        ' Reads the site whose SiteSys is 100000, preferring SiteName and falling back to
        ' SiteShortName. A missing row raises an exception from Rows(0).
        Return CStr(DataAccess.ExecuteCommand("SELECT ISNULL(SiteName,SiteShortName) as SiteName From Sites WHERE SiteSys=100000").Tables(0).Rows(0)(0))
    End Function

    ''' <summary>
    ''' Holds the texts of recently reported exceptions, at most 50, and is used to drop repeats.
    ''' ReportAnomaly locks on this object and clears it when the day changes.
    ''' </summary>
    Private anomalies As New Queue(Of String)

    ''' <summary>
    ''' This method reports Exceptions to the specified DataBase.
    ''' </summary>
    ''' <param name="exp">Exception to report</param>
    ''' <returns>Returns true if report success false otherwise</returns>
    Public Function ReportAnomaly(ByVal exp As Exception, Optional ByVal lngErrorNumber As Long = 0) As Boolean
        Try

            SyncLock anomalies
                ' Compares only the day of the month with previousDate, which the constructor
                ' sets, so the list is reset on the first report of a new day.
                If previousDate.Day <> Date.Today.Day Then
                    previousDate = Date.Today
                    anomalies.Clear()
                End If


                Dim errString As String = DALogReport.PrintExceptionRec(exp)

                ' Text already seen today returns False without reporting. The text is recorded
                ' before the communication-exception check, so those exceptions are deduplicated
                ' too but never sent.
                For Each str As String In anomalies
                    If errString = str Then
                        Return False
                    End If
                Next

                anomalies.Enqueue(errString)
                ' With a capacity of 50, the oldest text is dropped once a 51st is added.
                If anomalies.Count > 50 Then
                    anomalies.Dequeue()
                End If

                If TypeOf (exp) Is ServiceModel.CommunicationException Then
                    Return False
                End If

                Dim str1 As New StackTrace(exp)
                Dim str2 As StackTrace
                Dim asm As System.Reflection.Assembly

                asm = System.Reflection.Assembly.GetEntryAssembly
                Dim strSql As String = ""

                str2 = New StackTrace

                Dim lstParams As New ArrayList(Of Item)

                lstParams.Add(New Item("ErrorMessage", DALogReport.PrintExceptionRec(exp)))
                lstParams.Add(New Item("ErrorNumber", lngErrorNumber))
                ' A fresh stack trace of this call has ReportAnomaly itself at frame 0 and its
                ' caller at frame 1; the caller's type and method name become ProcedureName.
                lstParams.Add(New Item("ProcedureName", str2.GetFrames()(1).GetMethod().DeclaringType.FullName & "." & str2.GetFrames()(1).GetMethod().Name))
                ' The Application value is the entry assembly's product name from AssemblyDetails,
                ' two spaces, then the Windows Forms ProductVersion.
                lstParams.Add(New Item("Application", AssemblyDetails.GetProductName(asm) & "  " & Windows.Forms.Application.ProductVersion))
                ' This method always sends UserSys as -1 and SQLString as an empty string.
                lstParams.Add(New Item("UserSys", -1))

                lstParams.Add(New Item("SQLString", strSql))
                lstParams.Add(New Item("ComputerName", Environment.MachineName))

                ' Any failure, including the database call, is written to DALogReport and turns
                ' into False, so reporting does not throw to the caller.
                DataAccess.ExecuteCommand(GetAnomalyProcedureName() & PrepareParameters(lstParams))
                Return True

            End SyncLock

        Catch exa As Exception
            DALogReport.WriteLine(exa)
            Return False
        End Try
        Return False
    End Function
#End Region

    Private daSettings As DACommonSettings

    Public Sub New(ByVal daSettings As DACommonSettings)
        Me.daSettings = daSettings
        ' previousDate starts at today, so the first report of the day does not clear the anomaly
        ' list.
        previousDate = Date.Today
    End Sub

    Public ReadOnly Property Settings() As DACommonSettings
        Get
            Return daSettings
        End Get
    End Property

#Region "TestConnection"
    Public Sub Init()
    End Sub

    Public Function SetSession(ByVal Parameters As ArrayList(Of Item)) As DataSet
        Return DataAccess.ExecuteCommand("EXEC dbo.SetSession " & PrepareParameters(Parameters))
    End Function

    ''' <summary>
    ''' Holds the day of the last anomaly-list reset; ReportAnomaly compares and updates it.
    ''' </summary>
    Private previousDate As DateTime

    Public Shared Function ValidateKeyEx(ByVal licenseKey As String, ByVal OrganizationSys As Integer, ByVal PrimaryOrganizationSys As Integer) As EBApplicationSecurity
        Dim ebprov As New EBEncryption

        ' A blank or missing key throws ExpiredException. Otherwise validation is delegated to
        ' EBEncryption.ValidateKeyEx with both organization ids.
        If Not String.IsNullOrEmpty(licenseKey) Then
            Return ebprov.ValidateKeyEx(licenseKey, OrganizationSys, PrimaryOrganizationSys)
        Else
            Throw New ExpiredException(String.Format("Your current version is expired{0}.{1}Go to this link to upgrade your version http://www.product.example", ", Invalid LicenseKey", vbNewLine))
        End If

    End Function

    ''' <summary>
    ''' Opens a connection with the given credentials and runs SELECT '1'. It returns True only when
    ''' the first cell reads back as 1. A failure to connect propagates as an exception rather than
    ''' returning False.
    ''' </summary>
    Public Shared Function TestConnection(ByVal server As String, ByVal dbName As String, ByVal UserName As String, ByVal Password As String) As Boolean

        Dim ds As New DataSet
        Dim sqlAdapter As New Data.SqlClient.SqlDataAdapter
        Dim strConnection As String

        strConnection = DataAccess.FormatConnectionString(server, dbName, UserName, Password)

        Dim connection As New Data.SqlClient.SqlConnection(strConnection)
        connection.Open()

        sqlAdapter = New Data.SqlClient.SqlDataAdapter("SELECT '1'", connection)

        sqlAdapter.Fill(ds)

        If Not ds Is Nothing AndAlso ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows(0).Item(0).ToString = "1" Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Function TestConnection() As Boolean
        ' Tests the connection already configured in DataAccess. It returns False without running
        ' a query when there is no connection string or no settings object.
        If DataAccess.ConnectionString Is Nothing OrElse daSettings Is Nothing Then
            Return False
        End If

        Dim ds As DataSet


        ds = DataAccess.ExecuteCommand("SELECT '1'")

        If Not ds Is Nothing AndAlso ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows(0).Item(0).ToString = "1" Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region

    ''' <summary>
    ''' Values match the ScheduleActionTypeSys column. GetDispatchQueueScheduleAction filters on 2
    ''' and GetSQLScheduleActions on 3.
    ''' </summary>
    Public Enum ScheduleActionType
        AD = 1
        DispatchQueue = 2
        SQLCommand = 3
        BatchCommand = 4
        ExchangeSync = 5
    End Enum

    Public Function CheckUserExists(ByVal Parameters As ArrayList(Of Item)) As DataSet
        Return DataAccess.ExecuteCommand("EXEC dbo.eb_CheckUserExists " & PrepareParameters(Parameters))
    End Function

    Public Function InsertUpdateUser(ByVal Parameters As ArrayList(Of Item)) As DataSet
        Return DataAccess.ExecuteCommand("EXEC dbo.eb_InsertUpdateUser " & PrepareParameters(Parameters))
    End Function

    Public Function RemoveUsers(ByVal Parameters As ArrayList(Of Item)) As DataSet
        Return DataAccess.ExecuteCommand("EXEC dbo.eb_UsersRemove " & PrepareParameters(Parameters))
    End Function

    Public Function GetContactInformation(ByVal Parameters As ArrayList(Of Item)) As DataSet
        Return DataAccess.ExecuteCommand("EXEC dbo.eb_GetContactInformation " & PrepareParameters(Parameters))
    End Function

    Public Function GetOrganizationList(ByVal Parameters As ArrayList(Of Item), Optional ByVal enforceOnline As Boolean = False) As DataSet
        Return DataAccess.ExecuteCommand("EXEC dbo.eb_GetOrganizationList " & PrepareParameters(Parameters), False, enforceOnline)
    End Function

    Public Function GetUserContacts(ByVal Parameters As ArrayList(Of Item)) As DataSet
        Return DataAccess.ExecuteCommand("EXEC dbo.eb_GetUserContacts " & PrepareParameters(Parameters))
    End Function

    Public Function SendEmail(ByVal Parameters As ArrayList(Of Item)) As DataSet
        Return DataAccess.ExecuteCommand("EXEC dbo.eb_SendEmail " & PrepareParameters(Parameters))
    End Function

    Public Function GetServerDate() As Date
        Dim Res As DataSet
        ' Returns the database server's current time from GetDate(), not the client clock.
        Res = DataAccess.ExecuteCommand("SELECT GetDate() as Date")
        Return CDate(Res.Tables(0).Rows(0)("Date"))
    End Function

    Public Shared Function PrepareParameters(ByVal parameters As ArrayList(Of Item)) As String
        If parameters Is Nothing Then
            Return ""
        End If
        Dim tempParams As String, resParameters As String = ""

        For Each p As Item In parameters

            ' A Nothing entry throws ProgramException directly. Errors raised inside the Try below
            ' are wrapped in a plain Exception with the same message instead.
            If p Is Nothing Then
                Throw New ProgramException("Invalid database parameters.")
            End If

            Try
                ' An empty or missing name produces a positional argument with no @name= prefix,
                ' so its place in the list must match the procedure's parameter order.
                If p.Value Is Nothing OrElse Convert.ToString(p.Value) = "" Then
                    tempParams = ""
                Else
                    Dim name As String = Convert.ToString(p.Value)
                    ' Names are limited to letters, digits and underscore before they are placed
                    ' in the command text.
                    If Not IsParameterName(name) Then
                        Throw New ProgramException("Invalid database parameters.")
                    End If
                    tempParams = "@" & name & "= "
                End If
                ' Nothing and DBNull become NULL. This includes a Nullable with no value, which
                ' boxes to Nothing.
                If p.Tag Is Nothing OrElse TypeOf (p.Tag) Is DBNull Then
                    tempParams &= "NULL"
                Else
                    If TypeOf p.Tag Is [Char] OrElse TypeOf p.Tag Is String Then
                        Dim newValue As String = Convert.ToString(p.Tag)
                        ' Single quotes are doubled so the value stays a single string literal.
                        newValue = newValue.Replace("'", "''")
                        tempParams &= "'" & newValue & "'"
                    ElseIf TypeOf p.Tag Is DateTime Then
                        ' Dates use a fixed invariant format down to seconds, independent of the
                        ' client's culture; milliseconds are dropped.
                        tempParams &= "'" & Convert.ToDateTime(p.Tag).ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "'"
                    ElseIf TypeOf p.Tag Is [Boolean] Then
                        If CBool(p.Tag) Then
                            tempParams &= "1"
                        Else
                            tempParams &= "0"
                        End If
                    ElseIf IsNumericValue(p.Tag) Then
                        tempParams &= Convert.ToString(p.Tag, Globalization.CultureInfo.InvariantCulture)
                    Else
                        ' Any other type is sent as its quoted ToString text.
                        tempParams &= "'" & Convert.ToString(p.Tag).Replace("'", "''") & "'"
                    End If
                End If
            Catch ex As Exception
                Throw New Exception("Invalid database parameters.", ex)
            End Try

            If resParameters = "" Then
                resParameters &= tempParams
            Else
                resParameters = resParameters & ", " & tempParams
            End If
        Next

        Return resParameters
    End Function

    Private Shared Function IsParameterName(ByVal name As String) As Boolean
        For Each c As Char In name
            ' Char.IsLetterOrDigit accepts any Unicode letter or digit, not only ASCII ones.
            If Not (Char.IsLetterOrDigit(c) OrElse c = "_"c) Then
                Return False
            End If
        Next
        Return True
    End Function

    Private Shared Function IsNumericValue(ByVal value As Object) As Boolean
        ' Only these primitive numeric types go unquoted. A boxed enum is none of them, so it
        ' falls to the quoted ToString branch and is sent as its name; callers in this class pass
        ' CInt or Convert.ToInt32 of enums so the number is sent.
        Return TypeOf value Is Byte OrElse TypeOf value Is SByte OrElse
            TypeOf value Is Short OrElse TypeOf value Is UShort OrElse
            TypeOf value Is Integer OrElse TypeOf value Is UInteger OrElse
            TypeOf value Is Long OrElse TypeOf value Is ULong OrElse
            TypeOf value Is Single OrElse TypeOf value Is Double OrElse
            TypeOf value Is Decimal
    End Function

    Public Function GetDispatchQueueStatus(ByVal SelectType As Integer, ByVal TCPLatencyLimit As Integer, ByVal DispatchServerSys As Integer, ByVal Reprint As Boolean, ByVal ShowPrinted As Nullable(Of Boolean), ByVal ShowErrored As Nullable(Of Boolean), _
                                           ByVal ShowNotPrinted As Nullable(Of Boolean), ByVal ShowAssigned As Nullable(Of Boolean), ByVal ShowPrinting As Nullable(Of Boolean), ByVal ShowCancelled As Nullable(Of Boolean), ByVal StartDate As Nullable(Of Date), ByVal EndDate As Nullable(Of Date), _
                                           ByVal ApplicationFlag As ApplicationType, ByVal DispatchType As Integer, ByVal PrintingEnabled As Boolean, _
                                           ByVal EmailingEnabled As Boolean, ByVal EDIEnabled As Boolean, ByVal strEDISiteSys As String) As DataSet
        Dim Parameters As New ArrayList(Of Item)

        Parameters.Add(New Item("SelectType", SelectType))
        Parameters.Add(New Item("TCPLatencyLimit", TCPLatencyLimit))
        Parameters.Add(New Item("DispatchServerSys", DispatchServerSys))
        Parameters.Add(New Item("Reprint", Reprint))
        ' Optional filters are added only when they have a value, so an absent filter is left out
        ' of the argument list rather than sent as NULL.
        If ShowPrinted IsNot Nothing Then
            Parameters.Add(New Item("ShowPrinted", ShowPrinted.Value))
        End If
        If ShowErrored IsNot Nothing Then
            Parameters.Add(New Item("ShowErrored", ShowErrored.Value))
        End If
        If ShowNotPrinted IsNot Nothing Then
            Parameters.Add(New Item("ShowNotPrinted", ShowNotPrinted.Value))
        End If
        If ShowAssigned IsNot Nothing Then
            Parameters.Add(New Item("ShowAssigned", ShowAssigned.Value))
        End If

        If ShowPrinting IsNot Nothing Then
            Parameters.Add(New Item("ShowPrinting", ShowPrinting.Value))
        End If

        If ShowCancelled IsNot Nothing Then
            Parameters.Add(New Item("ShowCancelled", ShowCancelled.Value))
        End If

        If StartDate IsNot Nothing Then
            ' Start and end dates are sent as quoted yyyy-MM-dd strings, so only the calendar day
            ' reaches the procedure.
            Parameters.Add(New Item("StartDate", StartDate.Value.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)))
        End If
        If EndDate IsNot Nothing Then
            Parameters.Add(New Item("EndDate", EndDate.Value.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)))
        End If

        Parameters.Add(New Item("ApplicationFlag", Convert.ToInt32(ApplicationFlag)))
        Parameters.Add(New Item("DispatchType", DispatchType))
        Parameters.Add(New Item("PrintingEnabled", PrintingEnabled))
        Parameters.Add(New Item("EmailingEnabled", EmailingEnabled))
        Parameters.Add(New Item("EDIEnabled", EDIEnabled))
        Parameters.Add(New Item("strEDISiteSys", strEDISiteSys))

        Return DataAccess.ExecuteCommand("EXEC dbo.GetDispatchQueueStatus " & PrepareParameters(Parameters))
    End Function

    Public Sub ReprintJob(ByVal DispatchQueueSysString As String, Optional ByVal Mode As Integer = 0, Optional ByVal NonPrint As Boolean = False)
        Dim Parameters As New ArrayList(Of Item)

        Parameters.Add(New Item("DispatchQueueSysString", DispatchQueueSysString))
        Parameters.Add(New Item("Mode", Mode))
        Parameters.Add(New Item("NonPrint", NonPrint))

        DataAccess.ExecuteCommand("Exec ReprintJob " & PrepareParameters(Parameters))
    End Sub

    Public Sub InsertUpdateDispatchQueueEmail(ByVal DispatchQueueSys As Integer?, ByVal ApplicationFlag As Integer, ByVal ToAddress As String, ByVal FromAddress As String, Optional ByVal ToName As String = Nothing, Optional ByVal FromName As String = Nothing,
                                              Optional ByVal BCCAddress As String = Nothing, Optional ByVal CCAddress As String = Nothing, Optional ByVal Subject As String = Nothing, Optional ByVal Message As String = Nothing, Optional ByVal UserSys As Integer = -1)
        Dim Parameters As New ArrayList(Of Item)

        ' Unlike the dispatch-status filters, every argument here is always sent, so a Nothing
        ' DispatchQueueSys, name or address becomes NULL.
        Parameters.Add(New Item("DispatchQueueSys", DispatchQueueSys))
        Parameters.Add(New Item("ApplicationFlag", ApplicationFlag))
        Parameters.Add(New Item("ToAddress", ToAddress))
        Parameters.Add(New Item("FromAddress", FromAddress))
        Parameters.Add(New Item("ToName", ToName))
        Parameters.Add(New Item("FromName", FromName))
        Parameters.Add(New Item("BCCAddress", BCCAddress))
        Parameters.Add(New Item("CCAddress", CCAddress))
        Parameters.Add(New Item("Subject", Subject))
        Parameters.Add(New Item("Message", Message))
        Parameters.Add(New Item("UserSys", UserSys))

        DataAccess.ExecuteCommand("Exec dbo.InsertUpdateDispatchQueueEmail " & PrepareParameters(Parameters))
    End Sub

    Public Shared Function GetDispatchTypeText(ByVal DispatchType As Integer) As String

        ' Maps dispatch type codes 0 to 3 to their display words; any other code yields an empty
        ' string.
        If DispatchType = 0 Then
            Return "Print"
        ElseIf DispatchType = 1 Then
            Return "Email"
        ElseIf DispatchType = 2 Then
            Return "Fax"
        ElseIf DispatchType = 3 Then
            Return "EDI"
        Else
            Return ""
        End If

    End Function

    Public Shared Function GetValue(ByVal ds As DataSet, ByVal ColumnName As String, ByVal DefaultValue As Object) As Object
        ' Delegates to the DataTable overload using the first table; a missing DataSet or one with
        ' no tables gives the default.
        If ds Is Nothing OrElse ds.Tables.Count = 0 Then
            Return DefaultValue
        End If
        Return GetValue(ds.Tables(0), ColumnName, DefaultValue)
    End Function

    Public Shared Function GetValue(ByVal dt As DataTable, ByVal ColumnName As String, ByVal DefaultValue As Object) As Object
        If dt Is Nothing OrElse ColumnName Is Nothing Then
            Return DefaultValue
        End If
        Dim index As Integer
        index = dt.Columns.IndexOf(ColumnName)
        If index < 0 Then
            Return DefaultValue
        End If

        Dim res As Object
        ' Only row 0 is read. A table that has the column but no rows raises an exception here
        ' instead of returning the default.
        res = dt.Rows(0)(index)

        ' A database NULL (DBNull) is treated like a missing column and replaced by the default.
        If res Is Nothing OrElse res Is DBNull.Value Then
            Return DefaultValue
        End If

        Return res
    End Function


End Class
