' Runs SQL text against SQL Server and returns the first result as a DataSet, or Nothing when it
' holds no rows. ExecuteCommand and ExecuteCommandEx first try a cache keyed by the exact SQL
' text, then call InternalFill. InternalFill wraps every query between PreInternalFill and
' PostInternalFill, which share timeoutCount under a lock. While IsEnhanceTimeout is on, they
' raise each query's timeout to the largest one currently in flight. ExecuteNonQueryAsync spreads
' the same pair across its start and its completion callback. The file also defines a
' dispatch-queue schedule action that logs failures instead of throwing them.
Imports EBLP.LibraryInterface
Imports EBLP.CommonLib
Imports HelperLibrary
Imports System.Threading
Imports System.Data.SqlClient

''' <summary>
''' Control class for data access functions.
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class DataAccess

#Region " Class Variables "
    Private Shared connectionStringData As String
    ''' <summary>
    ''' A list sorted by SQL text and searched with BinarySearch. No expiry or size limit appears
    ''' here: entries stay until ClearCache is called or caching is turned off.
    ''' </summary>
    Private Shared cachedItems As New MapArrayList(Of String, DataSet)
    Private Shared useCache As Boolean = True

    Private Shared enhanceTimeout As Boolean = True
    Private Shared timeoutLock As New ReaderWriterLockSlim(LockRecursionPolicy.SupportsRecursion)
    ''' <summary>
    ''' Maps a timeout to the number of fills currently running with it. Because the list is kept
    ''' sorted, its last item holds the largest timeout in flight.
    ''' </summary>
    Private Shared timeoutCount As New MapArrayListSlim(Of Integer, Integer)(False, 30000)
#End Region

#Region " Class Properties "
    Public Shared Property IsCaching() As Boolean
        Get
            Return useCache
        End Get
        Set(ByVal value As Boolean)
            ' Turning caching off empties the cache, so turning it back on starts empty.
            useCache = value
            If Not value Then
                cachedItems.Clear()
            End If
        End Set
    End Property

    Public Shared Property IsEnhanceTimeout() As Boolean
        Get
            Return enhanceTimeout
        End Get
        Set(ByVal value As Boolean)
            enhanceTimeout = value
        End Set
    End Property

    Public Shared Sub ClearCache()
        cachedItems.Clear()
    End Sub

    ''' <summary>
    ''' Get/set connection string used to connect to an SQL database.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Property ConnectionString() As String
        Get
            Return connectionStringData
        End Get
        Set(ByVal value As String)
            connectionStringData = value
        End Set
    End Property
#End Region

#Region " Class Methods "

    ''' <summary>
    ''' Format connection string to use with SQL Server.
    ''' </summary>
    ''' <param name="server">SQL server address.</param>
    ''' <param name="dbName">SQL server database name.</param>
    ''' <param name="username">SQL server user id to login with.</param>
    ''' <param name="password">SQL server user password.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function FormatConnectionString(ByVal server As String, ByVal dbName As String, _
                                                  ByVal username As String, ByVal password As String) As String
        Dim sqlConnStringBuilder As New SqlClient.SqlConnectionStringBuilder

        With sqlConnStringBuilder
            .DataSource = server
            .InitialCatalog = dbName
            .UserID = username
            .Password = password
            .MinPoolSize = 7

            'Provide some reserved connections for the future

            'Pooling Min number of connections ensure
            'that a minimum number of connections are maintained.
        End With

        Return sqlConnStringBuilder.ConnectionString
    End Function

    ''' <summary>
    ''' Executes a command on a database.
    ''' </summary>
    ''' <param name="strConnection">Connection string used to connect to database.</param>
    ''' <param name="strSQL">SQL string to execute.</param>
    ''' <remarks></remarks>
    Public Shared Function ExecuteRemoteCommand(ByVal strConnection As String, _
                 ByVal strSQL As String, Optional ByVal enforceOnline As Boolean = True, _
                 Optional ByVal timeout As Integer = 60) As DataSet

        ' A null or empty connection string returns Nothing without running anything. Otherwise
        ' the connection is opened here, and the Using block closes it after the fill, even when
        ' the fill throws.
        Dim remoteDSObj As DataSet = Nothing
        Dim remoteSqlConnObj As SqlClient.SqlConnection

        'Connect to remote database
        If strConnection IsNot Nothing AndAlso strConnection.Length <> 0 Then
            remoteSqlConnObj = New SqlClient.SqlConnection(strConnection)

            remoteSqlConnObj.Open()
        Else
            Return Nothing
        End If

        Using remoteSqlConnObj
            remoteDSObj = InternalFill(strSQL, remoteSqlConnObj, timeout)
        End Using

        Return remoteDSObj
    End Function

    Public Shared Function ExecuteCommand(ByVal strSQL As String, Optional ByVal doNotCache As Boolean = True, _
                 Optional ByVal enforceOnline As Boolean = True, Optional ByVal timeout As Integer = 60) As DataSet

        Dim ds As DataSet = Nothing

        ' The cache is read only when doNotCache and enforceOnline are both False. With the
        ' defaults (True, True) it is bypassed completely.
        If IsCaching AndAlso Not doNotCache AndAlso Not enforceOnline Then
            ds = CachedResult(strSQL)
        End If

        ' InternalFill also returns Nothing for results with no rows. Those are never cached, so
        ' such queries always go to the database.
        If ds Is Nothing Then
            Using cn As SqlConnection = New SqlConnection(ConnectionString)
                cn.Open()
                ds = InternalFill(strSQL, cn, timeout)
            End Using

            ' Storing ignores enforceOnline. A call with doNotCache False and enforceOnline True
            ' therefore skips the lookup but refreshes the stored result.
            If IsCaching AndAlso Not doNotCache AndAlso ds IsNot Nothing Then
                CacheResult(strSQL, ds)
            End If
        End If

        Return ds
    End Function

    ''' <summary>
    ''' The cached result of the query, or Nothing. The cache is locked, as queries run on several
    ''' threads at once.
    ''' </summary>
    Private Shared Function CachedResult(ByVal strSQL As String) As DataSet
        SyncLock cachedItems
            ' The match is on the exact string, so differences in case or whitespace give separate
            ' entries.
            Dim i As Integer = cachedItems.BinarySearch(strSQL)
            If i < 0 Then Return Nothing
            DALogReport.WriteLine(String.Format("[DB Cached Command]: {0}", strSQL))
            Return cachedItems(i).Value
        End SyncLock
    End Function

    ''' <summary>
    ''' Stores the query's result, or replaces the one stored, under the same lock.
    ''' </summary>
    Private Shared Sub CacheResult(ByVal strSQL As String, ByVal ds As DataSet)
        SyncLock cachedItems
            Dim i As Integer = cachedItems.BinarySearch(strSQL)
            If i >= 0 Then
                cachedItems(i).Value = ds
            Else
                ' BinaryAdd keeps the list ordered for the next BinarySearch.
                cachedItems.BinaryAdd(strSQL, ds)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Raises the caller's timeout, through ByRef, to the largest one in flight, then counts it.
    ''' For example, with {60:1, 1800:1} in flight, a call with 60 becomes 1800 and the 1800 count
    ''' becomes 2. A call with 3600 keeps 3600 and adds a new entry. The caller must hand the raised
    ''' value to PostInternalFill.
    ''' </summary>
    Protected Shared Sub PreInternalFill(ByRef timeout As Integer)
        If Not IsEnhanceTimeout Then Exit Sub

        timeoutLock.EnterWriteLock()
        Try
            If timeoutCount.Count > 0 Then
                If timeout < timeoutCount(timeoutCount.Count - 1).Key Then
                    timeout = timeoutCount(timeoutCount.Count - 1).Key
                End If
            End If

            Dim index As Integer = timeoutCount.BinarySearch(timeout)
            If index < 0 Then
                timeoutCount.BinaryAdd(timeout, 1)
            Else
                Dim auxTimeout As MapItem(Of Integer, Integer) = timeoutCount(index)
                auxTimeout.Value += 1
            End If
        Finally
            timeoutLock.ExitWriteLock()
        End Try
    End Sub

    ''' <summary>
    ''' Empty SQL returns Nothing before the timeout bookkeeping starts. Any failure is held in e
    ''' until PostInternalFill has run, so the timeout entry is released on both success and error.
    ''' </summary>
    Public Shared Function InternalFill(ByRef strSQL As String, ByRef sqlConn As SqlClient.SqlConnection, ByVal timeout As Integer) As DataSet
        If String.IsNullOrEmpty(strSQL) Then Return Nothing

        Dim ds As New DataSet
        Dim e As Exception = Nothing
        Dim sqlDataAdapter As SqlDataAdapter

        PreInternalFill(timeout)
        Try
            DALogReport.WriteLine(String.Format("[DB Command]: {0}", strSQL))
            ' do mass query of tables
            sqlDataAdapter = New SqlClient.SqlDataAdapter(strSQL, sqlConn)
            ' Uses the timeout as raised by PreInternalFill, not the one the caller passed.
            sqlDataAdapter.SelectCommand.CommandTimeout = timeout

            ds = New DataSet
            sqlDataAdapter.Fill(ds)
        Catch ex As Exception
            e = ex
        End Try
        PostInternalFill(timeout)

        If e IsNot Nothing Then
            ' The outer message is the original error's message. Its inner PException carries the
            ' query text, and that one holds the original exception as its own inner exception.
            Throw New PException(e.Message, New PException(String.Format("[Query]: {0}", strSQL), e))
        End If

        If ds IsNot Nothing Then
            ' Only the first table is checked, so a result whose first table is empty returns
            ' Nothing even if later tables have rows.
            If ds.Tables.Count = 0 OrElse ds.Tables(0).Rows.Count = 0 Then ds = Nothing
        End If
        Return ds
    End Function

    ''' <summary>
    ''' Undoes one PreInternalFill count. An entry reaching zero is removed: with {60:1, 1800:2},
    ''' two calls with 1800 leave {60:1}. If the exact timeout is missing, as with -1, the last and
    ''' largest entry is decremented instead.
    ''' </summary>
    Protected Shared Sub PostInternalFill(ByVal timeout As Integer)
        If Not IsEnhanceTimeout Then Exit Sub

        timeoutLock.EnterWriteLock()
        Try
            Dim index As Integer = timeoutCount.BinarySearch(timeout)
            If index < 0 Then index = timeoutCount.Count - 1
            If index >= 0 Then
                If timeoutCount(index).Value <= 1 Then
                    timeoutCount.RemoveAt(index)
                Else
                    Dim auxTimeout As MapItem(Of Integer, Integer) = timeoutCount(index)
                    auxTimeout.Value -= 1
                End If
            End If
        Finally
            timeoutLock.ExitWriteLock()
        End Try
    End Sub

    ''' <summary>
    ''' Uses the caller's connection, or creates one from ConnectionString and hands it back through
    ''' ByRef. The connection is left open, so the caller owns it and must close it. Caching follows
    ''' the same rules as ExecuteCommand.
    ''' </summary>
    Public Shared Function ExecuteCommandEx(ByRef sqlConnectionObj As SqlConnection, ByVal strSQL As String, _
                 Optional ByVal doNotCache As Boolean = True, Optional ByVal enforceOnline As Boolean = True, _
                 Optional ByVal timeout As Integer = 60) As DataSet

        Dim ds As DataSet = Nothing

        If IsCaching AndAlso Not doNotCache AndAlso Not enforceOnline Then
            ds = CachedResult(strSQL)
        End If

        If ds Is Nothing Then
            If sqlConnectionObj Is Nothing Then
                sqlConnectionObj = New SqlConnection(ConnectionString)
            End If

            ' Any state other than Open leads to an Open call.
            If sqlConnectionObj.State <> ConnectionState.Open Then
                sqlConnectionObj.Open()
            End If

            ds = InternalFill(strSQL, sqlConnectionObj, timeout)

            If IsCaching AndAlso Not doNotCache AndAlso ds IsNot Nothing Then
                CacheResult(strSQL, ds)
            End If
        End If

        Return ds
    End Function

    ''' <summary>
    ''' Starts a non-query without waiting. The connection opened here is closed in
    ''' HandleNonQueryCallback. The callback gets the state object in Data and any exception in Tag.
    ''' A failure while starting closes the connection, releases the timeout entry and is rethrown
    ''' as PException.
    ''' </summary>
    Public Shared Function ExecuteNonQueryAsync(ByVal strSQL As String, ByVal callback As EventHandler(Of EventArgs(Of Object, Exception)), _
                                                Optional ByVal stateObject As Object = Nothing, Optional ByVal timeout As Integer = 60) As IAsyncResult
        Dim cmd As SqlCommand
        Dim acb As AsyncCallback
        Dim result As IAsyncResult = Nothing

        acb = New AsyncCallback(AddressOf HandleNonQueryCallback)
        ' The appended keyword lets this connection use the Begin/End command methods.
        Dim cn As New SqlConnection(ConnectionString & "; Asynchronous Processing=true")
        cmd = New SqlCommand(strSQL, cn)

        DALogReport.WriteLine(String.Format("[Begin DB Command]: {0}", strSQL))
        ' The connection is opened before PreInternalFill, so an open failure is not wrapped in
        ' PException and leaves no timeout entry.
        cn.Open()
        PreInternalFill(timeout)
        Try
            ' CommandTimeout keeps the raised value, and HandleNonQueryCallback reads it back to
            ' release that same entry.
            cmd.CommandTimeout = timeout
            result = cmd.BeginExecuteNonQuery(acb, New AsyncCallbackResult(callback, cmd, stateObject))
        Catch ex As Exception
            cn.Close()
            PostInternalFill(timeout)
            Throw New PException(ex.Message, ex)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Runs when the non-query completes. The state object is copied into args before
    ''' EndExecuteNonQuery, so the callback receives it even when the command failed.
    ''' EndExecuteNonQuery rethrows any command error, which is passed on in args.Tag.
    ''' </summary>
    Protected Shared Sub HandleNonQueryCallback(ByVal result As IAsyncResult)
        Dim acr As AsyncCallbackResult = Nothing
        Dim args As New EventArgs(Of Object, Exception)

        Try
            acr = CType(result.AsyncState, AsyncCallbackResult)
            args.Data = acr.StateObject
            acr.Command.EndExecuteNonQuery(result)

            DALogReport.WriteLine(String.Format("[End DB Command]: {0}", acr.Command.CommandText))
        Catch ex As Exception
            args.Tag = ex
        Finally
            If acr IsNot Nothing Then
                If acr.Command.Connection.State = ConnectionState.Open Then acr.Command.Connection.Close()
                PostInternalFill(acr.Command.CommandTimeout)
            Else
                ' Without the callback state, the original timeout is unknown. -1 makes
                ' PostInternalFill release the largest entry.
                PostInternalFill(-1)
            End If
        End Try

        ' The user callback runs only after the connection is closed and the timeout released. Its
        ' exceptions are logged so they don't leave this completion handler.
        Try
            If acr IsNot Nothing AndAlso acr.Callback IsNot Nothing Then
                acr.Callback.Invoke(Nothing, args)
            End If
        Catch ex As Exception
            DALogReport.WriteLine("[Unhandled Exception] " & AdvMessageBox.PrintExceptionRec(ex))
        End Try
    End Sub
#End Region

End Class

''' <summary>
''' Schedule action that the constructor enables and sets to run in a single-threaded apartment.
''' Failures are stored in Error and logged instead of being thrown. Two instances are equal exactly
''' when the base ScheduleAction comparison says so.
''' </summary>
Public Class DispatchQueueScheduleAction
    Inherits ScheduleEngine.ScheduleAction
    Implements IEquatable(Of DispatchQueueScheduleAction)

#Region " Constant Fields "
    Private Const typeStrField As String = "Dispatch Queue"
#End Region

#Region " Constructors "

    Public Sub New()
        Me.Enabled = True
        Me.ApartmentState = System.Threading.ApartmentState.STA
    End Sub

#End Region

#Region " Methods "

    Protected Overrides Sub InternalInvokeAction()
        Try
            MyBase.InternalInvokeAction()
        Catch exc As Exception
            Me.Error = exc
            DALogReport.WriteLine(exc)
        End Try
    End Sub

#End Region

#Region " Properties "
    Public Overrides ReadOnly Property TypeStr() As String
        Get
            Return typeStrField
        End Get
    End Property
#End Region

#Region " Overrides "
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim item As DispatchQueueScheduleAction = TryCast(obj, DispatchQueueScheduleAction)

        If obj Is Nothing Then Return False
        ' Another instance of this class goes to the typed comparison. Anything else falls back to
        ' the base Equals.
        If item IsNot Nothing Then Return DispatchQueueScheduleActionEquals(item)
        Return MyBase.Equals(obj)
    End Function

    Public Overloads Function DispatchQueueScheduleActionEquals(ByVal other As DispatchQueueScheduleAction) As Boolean
        If other Is Nothing Then Return False
        If MyBase.Equals(CType(other, ScheduleEngine.ScheduleAction)) Then Return True

        Return False
    End Function

#Region " IEquatable(Of DispatchQueueScheduleAction) Members "

    Private Overloads Function Equals1(ByVal other As DispatchQueueScheduleAction) As Boolean Implements IEquatable(Of DispatchQueueScheduleAction).Equals
        Return DispatchQueueScheduleActionEquals(other)
    End Function

#End Region
#End Region

End Class
