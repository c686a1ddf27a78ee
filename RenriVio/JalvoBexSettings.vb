' Keeps this program's chat, TAPI, AD, EX, update-field, thread-count and auto-start settings,
' reading and writing each one through DABaseSetting under the Root passed to the constructor. No
' value is cached: every getter reads its named value again on each call, and every Boolean getter
' returns True only when the stored value converts to the integer 1. Most setters and Set methods
' read the current value first, write only what differs, and raise their change event once at the
' end when something was written. SetTAPISettings and SetChatSettings are different: they always
' write and always raise. They also copy the values into the organisation records through the data
' access object built in the constructor.
Imports HelperLibrary
Imports DACommon

Public Class JalvoBexSettings
    Inherits DACommonSettings

    ''' <summary>
    ''' Each event is raised synchronously on the thread that made the change, after the registry
    ''' writes for that change have completed, and always with EventArgs.Empty.
    ''' </summary>
    Public Event ChatSettingsChanged As EventHandler
    Public Event ChatEnabledChanged As EventHandler
    Public Event TAPISettingsChanged As EventHandler
    Public Event TAPIEnabledChanged As EventHandler
    Public Event ADSettingsChanged As EventHandler
    Public Event ADEnabledChanged As EventHandler
    Public Event ADUpdateFieldsChanged As EventHandler

    Public Event ADOptionsChanged As EventHandler
    Public Event EXEnabledChanged As EventHandler
    Public Event EXSettingsChanged As EventHandler

    ''' <summary>
    ''' Built once in the constructor with a reference back to this object. Only SetTAPISettings and
    ''' SetChatSettings use it, to push values into the organisation records.
    ''' </summary>
    Private _evtaRioServerDataAccess As EvtaRioServerDataAccess

    Public Sub New(ByVal root As String)
        MyBase.New(root)
        ' Runs after MyBase.New so the base part, including whatever it does with root, is ready
        ' before Me is handed to the data access object.
        _evtaRioServerDataAccess = New EvtaRioServerDataAccess(Me)
    End Sub

    Public ReadOnly Property TAPIEnabled() As Boolean
        Get
            ' Only an exact 1 counts as enabled, so 0, 2 or -1 all read as False. The False passed
            ' to GetValue becomes 0 through Convert.ToInt32, and a stored string that is not a
            ' number makes Convert.ToInt32 throw FormatException.
            Dim enabled As Integer = Convert.ToInt32(DABaseSetting.GetValue(Root, "TAPIEnabled", False, False))
            If enabled = 1 Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property TAPITSPProviderName() As String
        Get
            ' Convert.ToString turns a Nothing result into an empty string, so callers get an
            ' empty string rather than Nothing.
            Return Convert.ToString(DABaseSetting.GetValue(Root, "TAPITSPProviderName", String.Empty, False))
        End Get
    End Property

    ''' <summary>
    ''' If any step throws, the remaining steps are skipped and the exception is passed on to the
    ''' caller, so the registry can hold the new values while the organisation records and listeners
    ''' do not. tapChangeUserStatusByServer is only sent to the database and
    ''' never stored in the registry.
    ''' </summary>
    Public Sub SetTAPISettings(ByVal enableTAPI As Boolean, ByVal providerName As String, ByVal tapChangeUserStatusByServer As Boolean)
        ' Both values are written without comparing them to what is stored. Calling this with
        ' unchanged arguments still writes, still updates the organisation records and still
        ' raises TAPISettingsChanged.
        DABaseSetting.SetValue(Root, "TAPITSPProviderName", providerName, Microsoft.Win32.RegistryValueKind.String, False)
        DABaseSetting.SetValue(Root, "TAPIEnabled", enableTAPI, Microsoft.Win32.RegistryValueKind.DWord, False)

        Dim items As New ArrayList(Of Item)()
        ' Flags reach the server as "1" or "0" strings keyed by name. For example, enableTAPI True
        ' with tapChangeUserStatusByServer False gives EnableTAPIFromServer = "1" and
        ' UpdateTAPIFromServer = "0".
        items.Add(New Item("EnableTAPIFromServer", If(enableTAPI, "1", "0")))
        items.Add(New Item("UpdateTAPIFromServer", If(tapChangeUserStatusByServer, "1", "0")))
        _evtaRioServerDataAccess.UpdateOrganizationsTAPIServerSettings(items)

        ' Raised last, so a listener that re-reads TAPIEnabled or TAPITSPProviderName sees the
        ' values just written.
        RaiseEvent TAPISettingsChanged(Me, EventArgs.Empty)
    End Sub

    Public Property DisplayChatMessages() As Boolean
        Get
            ' Same 1-means-true rule as TAPIEnabled, with a fallback of False.
            Dim displayChatMessagesValue As Integer = Convert.ToInt32(DABaseSetting.GetValue(Root, "DisplayChatMessages", False, False))
            If displayChatMessagesValue = 1 Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal value As Boolean)
            ' Reading the current value first skips the registry write when nothing would change.
            ' This setting has no change event, so other code only sees the new value on its next
            ' read.
            If Not DisplayChatMessages = value Then
                DABaseSetting.SetValue(Root, "DisplayChatMessages", value, Microsoft.Win32.RegistryValueKind.DWord, False)
            End If
        End Set
    End Property

    Public Property DisplayChatRawMessages() As Boolean
        Get
            Dim displayChatRawMessagesValue As Integer = Convert.ToInt32(DABaseSetting.GetValue(Root, "DisplayChatRawMessages", False, False))
            If displayChatRawMessagesValue = 1 Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal value As Boolean)
            If Not DisplayChatRawMessages = value Then
                DABaseSetting.SetValue(Root, "DisplayChatRawMessages", value, Microsoft.Win32.RegistryValueKind.DWord, False)
            End If
        End Set
    End Property

    Public Property DisplayStatusMessages() As Boolean
        Get
            Dim displayStatusMessagesValue As Integer = Convert.ToInt32(DABaseSetting.GetValue(Root, "DisplayStatusMessages", False, False))
            If displayStatusMessagesValue = 1 Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal value As Boolean)
            If Not DisplayStatusMessages = value Then
                DABaseSetting.SetValue(Root, "DisplayStatusMessages", value, Microsoft.Win32.RegistryValueKind.DWord, False)
            End If
        End Set
    End Property

    Public Property ChatEnabled() As Boolean
        Get
            ' Unlike the other enable flags, chat is given True as the fallback, which
            ' Convert.ToInt32 turns into 1.
            Dim chatEnabledValue As Integer = Convert.ToInt32(DABaseSetting.GetValue(Root, "ChatEnabled", True, False))
            If chatEnabledValue = 1 Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal value As Boolean)
            ' The event fires only on a real change, so assigning the same value twice notifies
            ' listeners at most once.
            If Not ChatEnabled = value Then
                DABaseSetting.SetValue(Root, "ChatEnabled", value, Microsoft.Win32.RegistryValueKind.DWord, False)
                RaiseEvent ChatEnabledChanged(Me, EventArgs.Empty)
            End If
        End Set
    End Property

    Public ReadOnly Property ChatTCPPort() As Integer
        Get
            ' Returned as stored, with no range check, so a value outside the valid port range
            ' reaches callers unchanged.
            Return Convert.ToInt32(DABaseSetting.GetValue(Root, "ChatTCPPort", 5222, False))
        End Get
    End Property

    Public ReadOnly Property ChatServerAddress() As String
        Get
            ' The local machine name is the fallback host.
            Return Convert.ToString(DABaseSetting.GetValue(Root, "ChatServerAddress", Environment.MachineName, False))
        End Get
    End Property

    ''' <summary>
    ''' Failures are passed on to the caller here as in SetTAPISettings. A failed database update leaves the new
    ''' port and address in the registry, and ChatSettingsChanged is not raised.
    ''' </summary>
    Public Sub SetChatSettings(ByVal serverAddress As String, ByVal tcpPort As Integer)
        ' The port is written as a DWord and the address as a String. Neither is validated before
        ' it is stored and sent to the organisation records.
        DABaseSetting.SetValue(Root, "ChatTCPPort", tcpPort, Microsoft.Win32.RegistryValueKind.DWord, False)
        DABaseSetting.SetValue(Root, "ChatServerAddress", serverAddress, Microsoft.Win32.RegistryValueKind.String, False)

        Dim items As New ArrayList(Of Item)()
        items.Add(New Item("ChatServer", serverAddress))
        ' The organisation record takes the port as text; tcpPort.ToString() gives plain decimal
        ' digits, for example 5222 becomes "5222".
        items.Add(New Item("ChatServerPort", tcpPort.ToString()))
        _evtaRioServerDataAccess.UpdateOrganizationsChatServerAndPortNumber(items)

        ' Raised even when the address and port match the stored ones, because nothing is compared
        ' before the writes.
        RaiseEvent ChatSettingsChanged(Me, EventArgs.Empty)
    End Sub

    Public Property ChatPingPongInterval() As Integer
        Get
            Return Convert.ToInt32(DABaseSetting.GetValue(Root, "ChatPingPongInterval", 60000, False))
        End Get
        Set(ByVal value As Integer)
            ' Same compare-then-write pattern as the flags, with no event and no range check. Zero
            ' or negative intervals are stored as given.
            If Not ChatPingPongInterval = value Then
                DABaseSetting.SetValue(Root, "ChatPingPongInterval", value, Microsoft.Win32.RegistryValueKind.DWord, False)
            End If
        End Set
    End Property

    Public Property ChatCallbackInterval() As Integer
        Get
            Return Convert.ToInt32(DABaseSetting.GetValue(Root, "ChatCallbackInterval", 3000, False))
        End Get
        Set(ByVal value As Integer)
            If Not ChatCallbackInterval = value Then
                DABaseSetting.SetValue(Root, "ChatCallbackInterval", value, Microsoft.Win32.RegistryValueKind.DWord, False)
            End If
        End Set
    End Property

    Public Property ChatMaxUsersPerTransaction() As Integer
        Get
            ' Fallback of 500; the value is returned without a range check.
            Return Convert.ToInt32(DABaseSetting.GetValue(Root, "ChatMaxUsersPerTransaction", 500, False))
        End Get
        Set(ByVal value As Integer)
            ' Written only on a real change; no listener is told.
            If Not ChatMaxUsersPerTransaction = value Then
                DABaseSetting.SetValue(Root, "ChatMaxUsersPerTransaction", value, Microsoft.Win32.RegistryValueKind.DWord, False)
            End If
        End Set
    End Property

    Public Property EXEnabled() As Boolean
        Get
            ' EX support reads as off unless the stored value is exactly 1.
            Dim exEnabledValue As Integer = Convert.ToInt32(DABaseSetting.GetValue(Root, "EXEnabled", False, False))
            If exEnabledValue = 1 Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal value As Boolean)
            If Not EXEnabled = value Then
                DABaseSetting.SetValue(Root, "EXEnabled", value, Microsoft.Win32.RegistryValueKind.DWord, False)
                ' Only the enable flag raises EXEnabledChanged. Server and credential changes go
                ' through SetEXSettings and raise EXSettingsChanged instead.
                RaiseEvent EXEnabledChanged(Me, EventArgs.Empty)
            End If
        End Set
    End Property

    Public ReadOnly Property EXServer() As String
        Get
            Return Convert.ToString(DABaseSetting.GetValue(Root, "EXServer", "http://127.0.0.1", False))
        End Get
    End Property

    Public ReadOnly Property EXDomainName() As String
        Get
            ' Empty-string fallback; Convert.ToString also maps a Nothing result to an empty
            ' string.
            Return Convert.ToString(DABaseSetting.GetValue(Root, "EXDomainName", String.Empty, False))
        End Get
    End Property

    Public ReadOnly Property EXUsername() As String
        Get
            Return Convert.ToString(DABaseSetting.GetValue(Root, "EXUsername", String.Empty, False))
        End Get
    End Property

    Public ReadOnly Property EXPassword() As String
        Get
            ' This getter and ADPassword are the only reads that pass True as the last argument,
            ' matching the True used when the passwords are written. Keep the flag the same on
            ' both the read and the write path.
            Return Convert.ToString(DABaseSetting.GetValue(Root, "EXPassword", String.Empty, True))
        End Get
    End Property

    Public Sub SetEXSettings(ByVal server As String, ByVal username As String, ByVal password As String, ByVal domainName As String)
        ' Each field is compared with its getter and written only when it differs. The flag
        ' records whether any write happened, so EXSettingsChanged fires once per call rather than
        ' once per field. If a write throws, the fields before it stay written and the event is
        ' not raised.
        Dim update As Boolean = False
        If Not server = EXServer Then
            DABaseSetting.SetValue(Root, "EXServer", server, Microsoft.Win32.RegistryValueKind.String, False)
            update = True
        End If
        If Not username = EXUsername Then
            DABaseSetting.SetValue(Root, "EXUsername", username, Microsoft.Win32.RegistryValueKind.String, False)
            update = True
        End If
        ' The comparison reads the stored password through EXPassword, so an unchanged password is
        ' never rewritten.
        If Not password = EXPassword Then
            DABaseSetting.SetValue(Root, "EXPassword", password, Microsoft.Win32.RegistryValueKind.String, True)
            update = True
        End If
        If Not domainName = EXDomainName Then
            DABaseSetting.SetValue(Root, "EXDomainName", domainName, Microsoft.Win32.RegistryValueKind.String, False)
            update = True
        End If
        ' Unlike SetTAPISettings and SetChatSettings, nothing is sent to the organisation records
        ' here. Listeners are the only way other code learns of the change.
        If update Then RaiseEvent EXSettingsChanged(Me, EventArgs.Empty)
    End Sub

    Public Property ADEnabled() As Boolean
        Get
            ' AD lookups read as off unless the stored value is exactly 1.
            Dim adEnabledValue As Integer = Convert.ToInt32(DABaseSetting.GetValue(Root, "ADEnabled", False, False))
            If adEnabledValue = 1 Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal value As Boolean)
            ' The event is raised only when the stored flag actually flips.
            If Not ADEnabled = value Then
                DABaseSetting.SetValue(Root, "ADEnabled", value, Microsoft.Win32.RegistryValueKind.DWord, False)
                RaiseEvent ADEnabledChanged(Me, EventArgs.Empty)
            End If
        End Set
    End Property

    Public ReadOnly Property ADServer() As String
        Get
            Return Convert.ToString(DABaseSetting.GetValue(Root, "ADServer", "127.0.0.1", False))
        End Get
    End Property

    Public ReadOnly Property ADDomainName() As String
        Get
            ' Empty-string fallback, as for the other text settings.
            Return Convert.ToString(DABaseSetting.GetValue(Root, "ADDomainName", String.Empty, False))
        End Get
    End Property

    Public ReadOnly Property ADUsername() As String
        Get
            Return Convert.ToString(DABaseSetting.GetValue(Root, "ADUsername", String.Empty, False))
        End Get
    End Property

    Public ReadOnly Property ADPassword() As String
        Get
            ' Read with the same True last argument used when SetADSettings writes it.
            Return Convert.ToString(DABaseSetting.GetValue(Root, "ADPassword", String.Empty, True))
        End Get
    End Property

    Public ReadOnly Property ADIncludeUsersWithEmail() As Boolean
        Get
            ' Both AD filter options fall back to True, which reads as on.
            Dim adIncludeUsersWithEmailValue As Integer = Convert.ToInt32(DABaseSetting.GetValue(Root, "ADIncludeUsersWithEmail", True, False))
            If adIncludeUsersWithEmailValue = 1 Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property ADShowEnabledUsersOnly() As Boolean
        Get
            Dim adShowEnabledUsersOnlyValue As Integer = Convert.ToInt32(DABaseSetting.GetValue(Root, "ADShowEnabledUsersOnly", True, False))
            If adShowEnabledUsersOnlyValue = 1 Then
                Return True
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Same per-field compare-and-write as SetEXSettings, applied to the AD values. Passing the
    ''' current values for all four fields writes nothing and raises no event.
    ''' </summary>
    Public Sub SetADSettings(ByVal server As String, ByVal username As String, ByVal password As String, ByVal domainName As String)
        Dim update As Boolean = False
        If Not server = ADServer Then
            DABaseSetting.SetValue(Root, "ADServer", server, Microsoft.Win32.RegistryValueKind.String, False)
            update = True
        End If
        If Not username = ADUsername Then
            DABaseSetting.SetValue(Root, "ADUsername", username, Microsoft.Win32.RegistryValueKind.String, False)
            update = True
        End If
        ' Compared through ADPassword, so the stored password is rewritten only when it differs.
        If Not password = ADPassword Then
            DABaseSetting.SetValue(Root, "ADPassword", password, Microsoft.Win32.RegistryValueKind.String, True)
            update = True
        End If
        If Not domainName = ADDomainName Then
            DABaseSetting.SetValue(Root, "ADDomainName", domainName, Microsoft.Win32.RegistryValueKind.String, False)
            update = True
        End If
        ' Raised once after all four comparisons, only if at least one write happened.
        If update Then RaiseEvent ADSettingsChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' With both options stored as True, for example, SetADOption(True, False) writes only
    ''' ADShowEnabledUsersOnly and raises ADOptionsChanged once.
    ''' </summary>
    Public Sub SetADOption(ByVal includeUsersWithEmail As Boolean, ByVal showEnabledUsersOnly As Boolean)
        Dim update As Boolean = False
        If Not includeUsersWithEmail = ADIncludeUsersWithEmail Then
            DABaseSetting.SetValue(Root, "ADIncludeUsersWithEmail", includeUsersWithEmail, Microsoft.Win32.RegistryValueKind.DWord, False)
            update = True
        End If
        If Not showEnabledUsersOnly = ADShowEnabledUsersOnly Then
            DABaseSetting.SetValue(Root, "ADShowEnabledUsersOnly", showEnabledUsersOnly, Microsoft.Win32.RegistryValueKind.DWord, False)
            update = True
        End If
        If update Then RaiseEvent ADOptionsChanged(Me, EventArgs.Empty)
    End Sub

    Public ReadOnly Property UFFirstName() As Boolean
        Get
            ' Every update-field flag falls back to True, so each field counts as selected until a
            ' value other than 1 is stored.
            Dim firstname As Integer = Convert.ToInt32(DABaseSetting.GetValue(Root, "UFFirstName", True, False))
            If firstname = 1 Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property UFLastName() As Boolean
        Get
            Dim lastname As Integer = Convert.ToInt32(DABaseSetting.GetValue(Root, "UFLastName", True, False))
            If lastname = 1 Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property UFPosition() As Boolean
        Get
            Dim posit As Integer = Convert.ToInt32(DABaseSetting.GetValue(Root, "UFPosition", True, False))
            If posit = 1 Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property UFPhone() As Boolean
        Get
            Dim phone As Integer = Convert.ToInt32(DABaseSetting.GetValue(Root, "UFPhone", True, False))
            If phone = 1 Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property UFFax() As Boolean
        Get
            ' Same 1-means-true rule as the other update-field flags.
            Dim fax As Integer = Convert.ToInt32(DABaseSetting.GetValue(Root, "UFFax", True, False))
            If fax = 1 Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property UFEmailAddress() As Boolean
        Get
            Dim ema As Integer = Convert.ToInt32(DABaseSetting.GetValue(Root, "UFEmailAddress", True, False))
            If ema = 1 Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property UFHomePhone() As Boolean
        Get
            Dim hphone As Integer = Convert.ToInt32(DABaseSetting.GetValue(Root, "UFHomePhone", True, False))
            If hphone = 1 Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property UFHomeAddress() As Boolean
        Get
            Dim hadd As Integer = Convert.ToInt32(DABaseSetting.GetValue(Root, "UFHomeAddress", True, False))
            If hadd = 1 Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property UFCell() As Boolean
        Get
            ' Same 1-means-true rule with a True fallback.
            Dim cell As Integer = Convert.ToInt32(DABaseSetting.GetValue(Root, "UFCell", True, False))
            If cell = 1 Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property UFHomeFax() As Boolean
        Get
            Dim hfax As Integer = Convert.ToInt32(DABaseSetting.GetValue(Root, "UFHomeFax", True, False))
            If hfax = 1 Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property UFHomeEmail() As Boolean
        Get
            Dim hema As Integer = Convert.ToInt32(DABaseSetting.GetValue(Root, "UFHomeEmail", True, False))
            If hema = 1 Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property UFHomeCity() As Boolean
        Get
            Dim hcity As Integer = Convert.ToInt32(DABaseSetting.GetValue(Root, "UFHomeCity", True, False))
            If hcity = 1 Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property UFHomeState() As Boolean
        Get
            Dim hstate As Integer = Convert.ToInt32(DABaseSetting.GetValue(Root, "UFHomeState", True, False))
            If hstate = 1 Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property UFHomeZip() As Boolean
        Get
            Dim hzip As Integer = Convert.ToInt32(DABaseSetting.GetValue(Root, "UFHomeZip", True, False))
            If hzip = 1 Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property UFPager() As Boolean
        Get
            Dim pager As Integer = Convert.ToInt32(DABaseSetting.GetValue(Root, "UFPager", True, False))
            If pager = 1 Then
                Return True
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Fifteen positional Booleans. Their order (homePhone, cell, homeAddress, homeCity, homeEmail,
    ''' homeFax and so on) does not follow the order of the properties above, so callers must match
    ''' this signature exactly.
    ''' </summary>
    Public Sub SetADUpdateFields(ByVal firstname As Boolean, ByVal lastname As Boolean, ByVal position As Boolean, ByVal phone As Boolean, ByVal fax As Boolean, ByVal emailAddress As Boolean, ByVal homePhone As Boolean, ByVal cell As Boolean, ByVal homeAddress As Boolean, ByVal homeCity As Boolean, ByVal homeEmail As Boolean, ByVal homeFax As Boolean, ByVal homeState As Boolean, ByVal homeZip As Boolean, ByVal pager As Boolean)
        ' A single flag collects changes across all fifteen fields, so ADUpdateFieldsChanged fires
        ' at most once per call. For example, flipping only fax and pager writes two values and
        ' raises the event once.
        Dim update As Boolean = False

        ' Each comparison reads the stored flag afresh through its property, so a field is
        ' rewritten only when the requested value differs.
        If Not firstname = UFFirstName Then
            DABaseSetting.SetValue(Root, "UFFirstName", firstname, Microsoft.Win32.RegistryValueKind.DWord, False)
            update = True
        End If

        If Not lastname = UFLastName Then
            DABaseSetting.SetValue(Root, "UFLastName", lastname, Microsoft.Win32.RegistryValueKind.DWord, False)
            update = True
        End If

        If Not position = UFPosition Then
            DABaseSetting.SetValue(Root, "UFPosition", position, Microsoft.Win32.RegistryValueKind.DWord, False)
            update = True
        End If

        If Not phone = UFPhone Then
            DABaseSetting.SetValue(Root, "UFPhone", phone, Microsoft.Win32.RegistryValueKind.DWord, False)
            update = True
        End If

        If Not fax = UFFax Then
            DABaseSetting.SetValue(Root, "UFFax", fax, Microsoft.Win32.RegistryValueKind.DWord, False)
            update = True
        End If

        If Not emailAddress = UFEmailAddress Then
            DABaseSetting.SetValue(Root, "UFEmailAddress", emailAddress, Microsoft.Win32.RegistryValueKind.DWord, False)
            update = True
        End If

        If Not homePhone = UFHomePhone Then
            DABaseSetting.SetValue(Root, "UFHomePhone", homePhone, Microsoft.Win32.RegistryValueKind.DWord, False)
            update = True
        End If

        ' The writes run in this order regardless of parameter order; it only matters when a write
        ' throws, because every field written before it stays changed.
        If Not homeAddress = UFHomeAddress Then
            DABaseSetting.SetValue(Root, "UFHomeAddress", homeAddress, Microsoft.Win32.RegistryValueKind.DWord, False)
            update = True
        End If

        If Not cell = UFCell Then
            DABaseSetting.SetValue(Root, "UFCell", cell, Microsoft.Win32.RegistryValueKind.DWord, False)
            update = True
        End If

        If Not homeFax = UFHomeFax Then
            DABaseSetting.SetValue(Root, "UFHomeFax", homeFax, Microsoft.Win32.RegistryValueKind.DWord, False)
            update = True
        End If

        If Not homeEmail = UFHomeEmail Then
            DABaseSetting.SetValue(Root, "UFHomeEmail", homeEmail, Microsoft.Win32.RegistryValueKind.DWord, False)
            update = True
        End If

        If Not homeCity = UFHomeCity Then
            DABaseSetting.SetValue(Root, "UFHomeCity", homeCity, Microsoft.Win32.RegistryValueKind.DWord, False)
            update = True
        End If

        If Not homeState = UFHomeState Then
            DABaseSetting.SetValue(Root, "UFHomeState", homeState, Microsoft.Win32.RegistryValueKind.DWord, False)
            update = True
        End If

        If Not homeZip = UFHomeZip Then
            DABaseSetting.SetValue(Root, "UFHomeZip", homeZip, Microsoft.Win32.RegistryValueKind.DWord, False)
            update = True
        End If

        If Not pager = UFPager Then
            DABaseSetting.SetValue(Root, "UFPager", pager, Microsoft.Win32.RegistryValueKind.DWord, False)
            update = True
        End If

        ' If any earlier write throws, the fields already written stay stored and this event is
        ' skipped.
        If update Then RaiseEvent ADUpdateFieldsChanged(Me, EventArgs.Empty)
    End Sub

    Public Property MaxThreads() As Integer
        Get
            ' Falls back to 1, with no range check, so zero or a negative count is returned as
            ' stored.
            Return Convert.ToInt32(DABaseSetting.GetValue(Root, "MaxThreads", 1, False))
        End Get
        Set(ByVal value As Integer)
            ' Unlike the other setters, this writes on every assignment without comparing first,
            ' and it raises no event.
            DABaseSetting.SetValue(Root, "MaxThreads", value, Microsoft.Win32.RegistryValueKind.DWord, False)
        End Set
    End Property

#Region "AutoRun"

    ''' <summary>
    ''' This reads and writes the machine-wide Windows Run key, not the settings root, under the
    ''' value name EvtaRioServerAdmin. It returns an empty string when no entry exists.
    ''' </summary>
    Public Overrides Property AutoRun() As String
        Get
            ' The Run key path replaces Root here, so this value is shared across the machine
            ' rather than kept with the other settings.
            Return Convert.ToString(DABaseSetting.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Run", "EvtaRioServerAdmin", String.Empty, False))
        End Get
        Set(ByVal value As String)
            ' Compared first so that an unchanged value causes no write to the machine-wide key.
            If Not AutoRun = value Then
                DABaseSetting.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Run", "EvtaRioServerAdmin", value, Microsoft.Win32.RegistryValueKind.String, False)
            End If
        End Set
    End Property

#End Region

End Class
