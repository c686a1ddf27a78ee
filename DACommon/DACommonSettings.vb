Imports Microsoft.Win32
Imports System.Data.SqlClient
''' <summary>
''' Exposes each product setting as a property over DABaseSetting. Instance members use the instance
''' root as their registry key, while Shared members use LocalRoot. Root and rootkey name the same
''' field, so members written with either one read and write the same key.
''' </summary>
Public Class DACommonSettings
    Public Sub New(ByVal root As String)
        Me.rootkey = root
        ' IsCaching is Shared, so creating any instance turns caching back on for every caller in
        ' the process. Setting it to True does not clear entries that were cached earlier.
        DABaseSetting.IsCaching = True
    End Sub
    ''' <summary>
    ''' A constant only; the base AutoRun property neither reads nor writes it.
    ''' </summary>
    Public Const AutoRunRoot As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Run"
    Dim rootkey As String

    ''' <summary>
    ''' DBSettingsChanged is raised by SetDBSettings after the new connection string is in place,
    ''' and also on demand through RaiseEventDBSettingsChanged.
    ''' </summary>
    Public Event DBSettingsChanged As EventHandler
    ''' <summary>
    ''' Raised by SetDBSettings before anything is written, so handlers still read the old server,
    ''' name, user and password.
    ''' </summary>
    Public Event DBSettingsChanging As EventHandler

    Public Event SMTPSettingsChanged As EventHandler
    Public Event SMTPEnableChanged As EventHandler
    Public Event SuppressMessageChanged As EventHandler
    Public Event FirstRunChanged As EventHandler
    Public Event ShowInTrayChanged As EventHandler
    ''' <summary>
    ''' Shared, so ClearCache raises it with Nothing as the sender.
    ''' </summary>
    Public Shared Event CacheClreared As EventHandler

    ''' <summary>
    ''' Builds the string from the stored server, database, user name and decrypted password. Each
    ''' read goes through the DABaseSetting cache, so values saved by SetDBSettings are seen here at
    ''' once while caching is on.
    ''' </summary>
    Public Function GetConnectionString() As String
        Return DataAccess.FormatConnectionString(DBServer, DBName, DBUsername, DBPassword)
    End Function


    ''' <summary>
    ''' Gets or sets a value indicates that the number of time an email must retry after failure.
    ''' </summary>
    Public Property EmailRetryNumberAfterFailure() As Integer
        Get
            ' A registry DWORD comes back as Int32, and a cached value comes back as the Integer
            ' passed to the setter. Convert.ToInt32 handles both. A missing value yields the
            ' default of 1.
            Dim i As Integer = Convert.ToInt32(DABaseSetting.GetValue(Root, "EmailRetryNumberAfterFailure", 1))
            Return i
        End Get
        Set(ByVal value As Integer)
            ' Setters in this class read the current value first and write only when it differs.
            ' Assigning an unchanged value therefore costs one read and no registry write.
            If value <> Me.EmailRetryNumberAfterFailure Then
                DABaseSetting.SetValue(Root, "EmailRetryNumberAfterFailure", value, RegistryValueKind.DWord)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Settings for autostart of applications.
    ''' </summary>
    Public Overridable Property AutoRun() As String
        Get
            ' The base implementation stores nothing: reads return an empty string and the setter
            ' ignores its value. The property is Overridable so that a derived class can supply
            ' the behaviour.
            Return ""
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    ''' <summary>
    ''' Gets or sets name of registry root. Commonly used in HKEY_LOCAL_MACHINE\SOFTWARE\%ProductName%
    ''' </summary>
    Public Shared Property LocalRoot As String

    ''' <summary>
    ''' Gets or set name of registry root. Commonly used in HKEY_LOCAL_MACHINE\Software\%CustomInfo$%\%ProductName%
    ''' </summary>

    Public Property Root As String
        Get
            Return rootkey
        End Get
        Set(ByVal value As String)
            ' Changing the root redirects later reads and writes to another key. Entries cached
            ' for the old root stay harmless, because the key path is part of every cache key.
            rootkey = value
        End Set
    End Property

    Public Shared Property ShowTrayIcon() As Boolean
        Get
            ' Read from the Shared LocalRoot, not the instance root. A missing value gives the
            ' Boolean default True, which Convert.ToInt32 turns into 1, so the icon shows by
            ' default. A stored 0 gives False.
            Dim val As Integer = Convert.ToInt32(DABaseSetting.GetValue(LocalRoot, "ShowTrayIcon", True))
            Return val = 1
        End Get
        Set(ByVal value As Boolean)
            If value <> ShowTrayIcon Then
                ' The Boolean is cached as is and written as a DWORD, so later reads see either
                ' True or 1, and Convert.ToInt32 maps both to 1.
                DABaseSetting.SetValue(LocalRoot, "ShowTrayIcon", value, RegistryValueKind.DWord)
            End If
        End Set
    End Property


    Public Shared Property LastConnectedService() As String
        Get
            ' An absent value gives an empty string.
            Dim val As String = Convert.ToString(DABaseSetting.GetValue(LocalRoot, "LastConnectedService", ""))
            Return val
        End Get
        Set(ByVal value As String)
            ' Writes without comparing first, and any exception is swallowed. DABaseSetting
            ' updates its cache before it touches the registry, so while caching is on, a failed
            ' write still leaves the new name visible to later reads in this process.
            Try
                DABaseSetting.SetValue(LocalRoot, "LastConnectedService", value, RegistryValueKind.String)
            Catch
            End Try
        End Set
    End Property


    Public Shared Property ConnectToLastConnectedService() As Boolean
        Get
            ' The default False converts to 0, so an absent value reads as False. Only a stored 1
            ' counts as True; any other DWORD, such as 2, also reads as False.
            Dim val As Integer = Convert.ToInt32(DABaseSetting.GetValue(LocalRoot, "ConnectToLastConnectedService", False))

            If val = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value <> ConnectToLastConnectedService Then
                DABaseSetting.SetValue(LocalRoot, "ConnectToLastConnectedService", value, RegistryValueKind.DWord)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets whether message is suppressed.
    ''' </summary>
    Public Property SuppressMessages() As Boolean
        Get
            ' The registry value name is SuppressMessage, singular, unlike the property name. The
            ' default True keeps messages suppressed until a 0 is stored.
            Dim val As Integer = Convert.ToInt32(DABaseSetting.GetValue(rootkey, "SuppressMessage", True))

            If val = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value <> Me.SuppressMessages Then
                DABaseSetting.SetValue(rootkey, "SuppressMessage", value, RegistryValueKind.DWord)
                ' Raised only after a real change has been written, so a handler that re-reads the
                ' property sees the new value.
                RaiseEvent SuppressMessageChanged(Me, EventArgs.Empty)
            End If
        End Set
    End Property

    Public Property ShowInTray() As Boolean
        Get
            ' A separate setting from the Shared ShowTrayIcon: this one lives under the instance
            ' root, uses its own value name and also defaults to True.
            Dim val As Integer = Convert.ToInt32(DABaseSetting.GetValue(rootkey, "ShowInTray", True))

            If val = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value <> Me.ShowInTray Then
                DABaseSetting.SetValue(rootkey, "ShowInTray", value, RegistryValueKind.DWord)
                RaiseEvent ShowInTrayChanged(Me, EventArgs.Empty)
            End If
        End Set
    End Property

    Public Property FirstRun() As Boolean
        Get
            ' Unlike the other flags, this uses Convert.ToBoolean, so any nonzero DWORD (not just
            ' 1) reads as True. An absent value gives True, which means a fresh install starts in
            ' first-run state.
            Return Convert.ToBoolean(DABaseSetting.GetValue(rootkey, "FirstRun", True))
        End Get
        Set(ByVal value As Boolean)
            If value <> Me.FirstRun Then
                DABaseSetting.SetValue(rootkey, "FirstRun", value, RegistryValueKind.DWord)
                RaiseEvent FirstRunChanged(Me, EventArgs.Empty)
            End If
        End Set
    End Property


    Public Shared Sub ClearCache()
        ' Drops every cached setting for all instances, so the next reads go back to the registry.
        ' This is the only way values written by another process become visible while caching is
        ' on.
        DABaseSetting.ClearCache()
        RaiseEvent CacheClreared(Nothing, EventArgs.Empty)
    End Sub
#Region "Database Property"
    Public ReadOnly Property DBServer() As String
        Get
            Dim server As String = Convert.ToString(DABaseSetting.GetValue(rootkey, "DBServer", "127.0.0.1"))

            Return server
        End Get
    End Property

    Public ReadOnly Property DBName() As String
        Get
            Dim name As String = Convert.ToString(DABaseSetting.GetValue(rootkey, "DBName", "BrideRel"))
            Return name
        End Get
    End Property

    Public ReadOnly Property DBUsername() As String
        Get
            Dim uname As String = Convert.ToString(DABaseSetting.GetValue(rootkey, "DBUsername", "admin"))
            Return uname
        End Get
    End Property


    ''' <summary>
    ''' Gets or sets string of last parameter for the service
    ''' </summary>
    ''' <remarks>We need to know what is the last parameter passed into a service.  This is for determining whether the system should show which item</remarks>
    Public Property LastParameterForService() As String
        Get
            ' Empty when absent. The setter uses VB string comparison, where Nothing equals an
            ' empty string, so assigning Nothing while no value is stored writes nothing.
            Dim val As String = Convert.ToString(DABaseSetting.GetValue(Root, "LastParameterForService", ""))
            Return val
        End Get
        Set(ByVal value As String)
            If value <> Me.LastParameterForService Then
                DABaseSetting.SetValue(Root, "LastParameterForService", value, RegistryValueKind.String)
            End If
        End Set
    End Property


    Public ReadOnly Property DBPassword() As String
        Get
            ' Read with decryption on a cache miss: the stored value must be a non-empty byte
            ' array, which is decrypted. A plain string or an empty array gives the empty default.
            ' On a cache hit, the cached plaintext is returned without decrypting, because
            ' SetValue caches the value before encrypting it.
            Dim pword As String = Convert.ToString(DABaseSetting.GetValue(rootkey, "DBPassword", "", True))
            Return pword
        End Get
    End Property

    Public Sub SetDBSettings(ByVal server As String, ByVal databaseName As String, ByVal username As String, ByVal password As String)
        ' If any one of the four values differs from what is stored, all four are rewritten. If
        ' none differ, nothing is written and no event fires. VB string rules treat Nothing and an
        ' empty string as equal here.
        If server <> Me.DBServer OrElse _
           databaseName <> Me.DBName OrElse _
           username <> Me.DBUsername OrElse _
           password <> Me.DBPassword Then


            RaiseEvent DBSettingsChanging(Me, EventArgs.Empty)

            ' Root and rootkey are the same field, so these writes land where the DB properties
            ' read from.
            DABaseSetting.SetValue(Root, "DBServer", server, RegistryValueKind.String)
            DABaseSetting.SetValue(Root, "DBName", databaseName, RegistryValueKind.String)
            DABaseSetting.SetValue(Root, "DBUsername", username, RegistryValueKind.String)
            ' The String kind is ignored when encrypting: DABaseSetting stores the encrypted bytes
            ' as a Binary value, which is the form the DBPassword getter expects.
            DABaseSetting.SetValue(Root, "DBPassword", password, RegistryValueKind.String, True)

            ' The live connection string is built directly from the arguments, so DataAccess gets
            ' the new values without another registry read.
            Dim connStr As New SqlConnectionStringBuilder
            connStr.DataSource = server
            connStr.InitialCatalog = databaseName
            connStr.UserID = username
            connStr.Password = password


            ' Set before DBSettingsChanged is raised, so handlers that open connections already
            ' use the new settings.
            DataAccess.ConnectionString = connStr.ConnectionString
            RaiseEvent DBSettingsChanged(Me, EventArgs.Empty)
        End If
    End Sub


    ''' <summary>
    ''' Lets outside code notify DBSettingsChanged listeners without changing anything, since an
    ''' event can only be raised from inside its own class.
    ''' </summary>
    Public Sub RaiseEventDBSettingsChanged()
        RaiseEvent DBSettingsChanged(Me, EventArgs.Empty)
    End Sub

#End Region

    ''' <summary>
    ''' Get or sets database backup location.
    ''' </summary>
    Public Property DBBackupLocation() As String
        Get
            ' An empty string when unset.
            Dim val As String = Convert.ToString(DABaseSetting.GetValue(rootkey, "DBBackupLocation", String.Empty))
            Return val
        End Get
        Set(ByVal value As String)
            If Me.DBBackupLocation <> value Then
                DABaseSetting.SetValue(rootkey, "DBBackupLocation", value, RegistryValueKind.String)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets forced email address. This is where all emails goes
    ''' except for sent from web.
    ''' </summary>
    ''' <remarks>
    ''' When forced, all emails will be sent to this email address.
    ''' </remarks>
    Public Property ForceEmailsAddress() As String
        Get
            ' Holds only the address. Whether mail is redirected to it is decided by
            ' ForceEmailsToAddress.
            Dim val As String = Convert.ToString(DABaseSetting.GetValue(rootkey, "ForceEmailsAddress", ""))
            Return val
        End Get
        Set(ByVal value As String)
            If Me.ForceEmailsAddress <> value Then
                DABaseSetting.SetValue(rootkey, "ForceEmailsAddress", value, RegistryValueKind.String)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a value indicating that emails must be forced to the forced
    ''' emails address.
    ''' </summary>
    Public Property ForceEmailsToAddress() As Boolean
        Get
            ' Defaults to False. Only a stored DWORD of 1 turns redirection on.
            Dim val As Integer = Convert.ToInt32(DABaseSetting.GetValue(rootkey, "ForceEmailsToAddress", False))

            If val = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value <> Me.ForceEmailsToAddress Then
                DABaseSetting.SetValue(rootkey, "ForceEmailsToAddress", value, RegistryValueKind.DWord)
            End If
        End Set
    End Property

#Region "SMTP Property"

    ''' <summary>
    ''' Gets or sets whether SMTP is enabled
    ''' </summary>
    Public Property SMTPEnabled() As Boolean
        Get
            ' Defaults to False. Only a stored 1 reads as True.
            Dim val As Integer = Convert.ToInt32(DABaseSetting.GetValue(rootkey, "SMTPEnabled", False))

            If val = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value <> Me.SMTPEnabled Then
                DABaseSetting.SetValue(rootkey, "SMTPEnabled", value, RegistryValueKind.DWord)
                ' Only this flag raises SMTPEnableChanged. Server, user, password and notification
                ' address are changed together through SetSMTPSettings, which raises its own
                ' event.
                RaiseEvent SMTPEnableChanged(Me, EventArgs.Empty)
            End If
        End Set
    End Property

    Public ReadOnly Property SMTPServer() As String
        Get
            Dim server As String = Convert.ToString(DABaseSetting.GetValue(rootkey, "SMTPServer", "127.0.0.1"))

            Return server
        End Get
    End Property

    Public ReadOnly Property ServiceNotificationsEmail() As String
        Get
            Dim email As String = Convert.ToString(DABaseSetting.GetValue(rootkey, "ServiceNotificationsEmail", ""))
            Return email
        End Get
    End Property

    Public ReadOnly Property SMTPUsername() As String
        Get
            Dim uname As String = Convert.ToString(DABaseSetting.GetValue(rootkey, "SMTPUsername", String.Empty))
            Return uname
        End Get
    End Property

    Public ReadOnly Property SMTPPassword() As String
        Get
            ' Decrypted in the same way as DBPassword. It is empty when absent or not stored as
            ' bytes.
            Dim pword As String = Convert.ToString(DABaseSetting.GetValue(rootkey, "SMTPPassword", String.Empty, True))
            Return pword
        End Get
    End Property

    ''' <summary>
    ''' Unlike SetDBSettings, each field is compared and written on its own, so only changed values
    ''' are rewritten. For example, passing the current server with a new password writes only the
    ''' password. A single SMTPSettingsChanged fires at the end if at least one field changed.
    ''' </summary>
    Public Sub SetSMTPSettings(ByVal server As String, ByVal username As String, ByVal password As String, ByVal notificationsEmail As String)
        Dim isChanged As Boolean = False
        If server <> Me.SMTPServer Then
            DABaseSetting.SetValue(Root, "SMTPServer", server, RegistryValueKind.String)
            isChanged = True
        End If

        If username <> Me.SMTPUsername Then
            DABaseSetting.SetValue(Root, "SMTPUsername", username, RegistryValueKind.String)
            isChanged = True
        End If

        If password <> Me.SMTPPassword Then
            ' Stored encrypted as Binary, which matches the decrypting read in SMTPPassword.
            DABaseSetting.SetValue(Root, "SMTPPassword", password, RegistryValueKind.String, True)
            isChanged = True
        End If

        If notificationsEmail <> Me.ServiceNotificationsEmail Then
            DABaseSetting.SetValue(Root, "ServiceNotificationsEmail", notificationsEmail, RegistryValueKind.String)
            isChanged = True
        End If

        If isChanged Then
            RaiseEvent SMTPSettingsChanged(Me, EventArgs.Empty)
        End If
    End Sub
#End Region

#Region "Log Property"
    ''' <summary>
    ''' Gets or sets Dispatch Control Server system mode.
    ''' </summary>
    Public Property DispatchServerSys() As Integer
        Get
            ' The Boolean default False becomes 0 through Convert.ToInt32, so an absent mode reads
            ' as 0. The setter stores the Integer as a DWORD.
            Dim val As Integer = Convert.ToInt32(DABaseSetting.GetValue(rootkey, "DispatchServerSys", False))

            Return val
        End Get
        Set(ByVal value As Integer)
            If value <> Me.DispatchServerSys Then
                DABaseSetting.SetValue(rootkey, "DispatchServerSys", value, RegistryValueKind.DWord)
            End If
        End Set
    End Property


    ''' <summary>
    ''' Gets or sets the log interval in db. If the system is in log mode, this indicates how long a log
    ''' can stay in the database.
    ''' </summary>
    ''' <value>Value is in minutes</value>
    ''' <returns>Value in minutes</returns>
    Public Property LogInterval() As Integer
        Get
            ' In minutes; 0 when absent.
            Dim val As Integer = Convert.ToInt32(DABaseSetting.GetValue(rootkey, "LogInterval", 0))

            Return val
        End Get
        Set(ByVal value As Integer)
            If value <> Me.LogInterval Then
                DABaseSetting.SetValue(rootkey, "LogInterval", value, RegistryValueKind.DWord)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the LogChat to be enabled.
    ''' </summary>
    Public Property LogChatEnabled() As Boolean
        Get
            ' This log flag and the ones below share one shape: the default is False, only a
            ' stored 1 reads as True, and the setter writes only on change and raises no event.
            Dim val As Integer = Convert.ToInt32(DABaseSetting.GetValue(rootkey, "LogChatEnabled", False))

            If val = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value <> Me.LogChatEnabled Then
                DABaseSetting.SetValue(rootkey, "LogChatEnabled", value, RegistryValueKind.DWord)
            End If
        End Set
    End Property


    ''' <summary>
    ''' Gets or sets the LogSchedule to be enabled.
    ''' </summary>
    Public Property LogScheduleEnabled() As Boolean
        Get
            Dim val As Integer = Convert.ToInt32(DABaseSetting.GetValue(rootkey, "LogScheduleEnabled", False))

            If val = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value <> Me.LogScheduleEnabled Then
                DABaseSetting.SetValue(rootkey, "LogScheduleEnabled", value, RegistryValueKind.DWord)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the LogSqlCommand to be enabled.
    ''' </summary>
    Public Property LogSqlCommandEnabled() As Boolean
        Get
            Dim val As Integer = Convert.ToInt32(DABaseSetting.GetValue(rootkey, "LogSqlCommandEnabled", False))

            If val = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value <> Me.LogSqlCommandEnabled Then
                DABaseSetting.SetValue(rootkey, "LogSqlCommandEnabled", value, RegistryValueKind.DWord)
            End If
        End Set
    End Property


    ''' <summary>
    ''' Gets or sets the LogsiteEnabled to be enabled.
    ''' </summary>
    Public Property LogEDISiteEnabled() As Boolean
        Get
            Dim val As Integer = Convert.ToInt32(DABaseSetting.GetValue(rootkey, "LogEDISiteEnabled", False))

            If val = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value <> Me.LogEDISiteEnabled Then
                DABaseSetting.SetValue(rootkey, "LogEDISiteEnabled", value, RegistryValueKind.DWord)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Enables the log for email system.
    ''' </summary>
    Public Property LogEXSynchronizationEnabled() As Boolean
        Get
            ' Written with Root rather than rootkey, which is the same field and therefore the
            ' same registry key.
            Dim val As Integer = Convert.ToInt32(DABaseSetting.GetValue(Root, "LogEXSynchronizationEnabled", False))

            If val = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value <> Me.LogEXSynchronizationEnabled Then
                DABaseSetting.SetValue(Root, "LogEXSynchronizationEnabled", value, RegistryValueKind.DWord)
            End If
        End Set
    End Property

    Public Property LogADSynchronizationEnabled() As Boolean
        Get
            Dim val As Integer = Convert.ToInt32(DABaseSetting.GetValue(rootkey, "LogADSynchronizationEnabled", False))

            If val = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value <> Me.LogADSynchronizationEnabled Then
                DABaseSetting.SetValue(rootkey, "LogADSynchronizationEnabled", value, RegistryValueKind.DWord)
            End If
        End Set
    End Property


    ''' <summary>
    ''' Gets or sets the LogSecurity to be enabled.
    ''' </summary>
    Public Property LogSecurityEnabled() As Boolean
        Get
            Dim val As Integer = Convert.ToInt32(DABaseSetting.GetValue(rootkey, "LogSecurityEnabled", False))

            If val = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value <> Me.LogSecurityEnabled Then
                DABaseSetting.SetValue(rootkey, "LogSecurityEnabled", value, RegistryValueKind.DWord)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the LogPrint enabled.
    ''' </summary>
    Public Property LogPrintEnabled() As Boolean
        Get
            Dim val As Integer = Convert.ToInt32(DABaseSetting.GetValue(rootkey, "LogPrintEnabled", False))

            If val = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value <> Me.LogPrintEnabled Then
                DABaseSetting.SetValue(rootkey, "LogPrintEnabled", value, RegistryValueKind.DWord)
            End If
        End Set
    End Property


    ''' <summary>
    ''' Gets or sets whether service has crashed.
    ''' </summary>
    Public Property IsServiceCrashed() As Boolean
        Get
            ' Stored in the registry under the instance root, so the flag outlasts a restart of
            ' the process until it is set back to False.
            Dim val As Integer = Convert.ToInt32(DABaseSetting.GetValue(rootkey, "IsServiceCrashed", False))

            If val = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value <> Me.IsServiceCrashed Then
                DABaseSetting.SetValue(rootkey, "IsServiceCrashed", value, RegistryValueKind.DWord)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the LogEmail to be enabled.
    ''' </summary>
    Public Property LogEmailEnabled() As Boolean
        Get
            Dim val As Integer = Convert.ToInt32(DABaseSetting.GetValue(rootkey, "LogEmailEnabled", False))

            If val = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value <> Me.LogEmailEnabled Then
                DABaseSetting.SetValue(rootkey, "LogEmailEnabled", value, RegistryValueKind.DWord)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the post calls queue to be enabled.
    ''' </summary>
    Public Property LogDispatchQueueEnabled() As Boolean
        Get
            Dim val As Integer = Convert.ToInt32(DABaseSetting.GetValue(rootkey, "LogDispatchQueueEnabled", False))

            If val = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value <> Me.LogDispatchQueueEnabled Then
                DABaseSetting.SetValue(rootkey, "LogDispatchQueueEnabled", value, RegistryValueKind.DWord)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the LogTAPI to be enabled.
    ''' </summary>
    Public Property LogTAPIEnabled() As Boolean
        Get
            Dim val As Integer = Convert.ToInt32(DABaseSetting.GetValue(rootkey, "LogTAPIEnabled", False))

            If val = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value <> Me.LogTAPIEnabled Then
                DABaseSetting.SetValue(rootkey, "LogTAPIEnabled", value, RegistryValueKind.DWord)
            End If
        End Set
    End Property


    Public Property LogContImportSiteEnabled() As Boolean
        Get
            ' Uses Root, which is the same key as rootkey.
            Dim val As Integer = Convert.ToInt32(DABaseSetting.GetValue(Root, "LogContImportSiteEnabled", False))

            If val = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value <> Me.LogContImportSiteEnabled Then
                DABaseSetting.SetValue(Root, "LogContImportSiteEnabled", value, RegistryValueKind.DWord)
            End If
        End Set
    End Property


    Public Property LogRealTimeImport() As Boolean
        Get
            ' Defaults to False, and only a stored 1 reads as True.
            Dim val As Integer = Convert.ToInt32(DABaseSetting.GetValue(Root, "LogRealTimeImport", False))

            If val = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value <> Me.LogRealTimeImport Then
                DABaseSetting.SetValue(Root, "LogRealTimeImport", value, RegistryValueKind.DWord)
            End If
        End Set
    End Property
#End Region

End Class
