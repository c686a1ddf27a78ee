' Runs a hidden form whose notification-area icon and context menu control one of several
' installed instances of a Windows service and open windows of a separate admin executable. On
' load it builds the instance submenu from services whose display name starts with a product
' prefix. It then picks the instance to track from the starter or from saved settings, refreshes
' the status and replays any action the starter requested. A timer calls RefreshServiceStatus to
' keep the title, tooltip and service items in step with the service state. Menu handlers first
' try to restore an existing admin window by its title, and otherwise start the admin executable,
' caching each launched process by its argument string; actions needing rights go through
' LaunchMeAsAdmin, which may restart this tray elevated and exit.
Imports System.Runtime.InteropServices
Imports System.Globalization
Imports System.IO
Imports System.ServiceProcess
Imports HelperLibrary
Imports DACommon
Imports ServerAdminCommon


Public Class TrayIconForm
    ''' <summary>
    ''' A fixed culture with user overrides ignored, so ToTitleCase gives the same casing on every
    ''' machine.
    ''' </summary>
    Private USCultureInfo As New CultureInfo("en-US", False)
    ''' <summary>
    ''' Admin processes started by this tray, keyed by their full argument string. Entries must stay
    ''' sorted, because LaunchAdminExe finds them with BinarySearch and inserts them with BinaryAdd.
    ''' </summary>
    Private cachedProcess As New MapArrayListSlim(Of String, Process)()

    Private Sub ToolStripMenuItemExitTray_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripMenuItemExitTray.Click
        Try
            ' With no argument, CloseAllProcesses targets every running process with the admin
            ' executable's name, not only those this tray started.
            CloseAllProcesses()
            Application.Exit()
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Collects every cached process whose key lacks "openmain", so switching instance leaves the
    ''' main admin window open. Processes that have already exited are still returned;
    ''' CloseAllProcesses skips them.
    ''' </summary>
    Private ReadOnly Property GetProcessListExceptMain() As Process()
        Get
            Dim procList As New ArrayListSlim(Of Process)

            For Each kvp As MapItem(Of String, Process) In cachedProcess
                If Not kvp.Key.Contains("openmain") Then
                    procList.Add(kvp.Value)
                End If
            Next

            Return procList.ToArray()
        End Get
    End Property

    ''' <summary>
    ''' Asks each process to close its main window, then kills it if it is still running. There is
    ''' no wait between the close request and the check, so a process that has not finished exiting
    ''' by then is killed.
    ''' </summary>
    Private Sub CloseAllProcesses(Optional procList() As Process = Nothing)
        If procList Is Nothing Then
            ' The default is every process on the machine with the admin name, whoever started it.
            procList = Process.GetProcessesByName(ProcessName)
        End If

        For Each proc As Process In procList
            ' An exited process is skipped, because CloseMainWindow and Kill are not used on a
            ' process that has already ended.
            If proc.HasExited Then
                Continue For
            End If

            proc.CloseMainWindow()
            ' Refresh drops the cached process state so that HasExited is read again after the
            ' close request.
            proc.Refresh()

            If Not proc.HasExited Then
                proc.Kill()
            End If
        Next
    End Sub

    ''' <summary>
    ''' This name and ProcessName must stay in step: one starts the executable and the other finds
    ''' it with GetProcessesByName, which takes the name without ".exe".
    ''' </summary>
    Private ReadOnly Property AdminFileName() As String
        Get
            If ApplicationType.EvtaRioServer <> TrayApplicationStarter.ApplicationType Then
                Return "SytariaServerAdmin.exe"
            Else
                Return "EvtaRioServerAdmin.exe"
            End If
        End Get
    End Property
    Private ReadOnly Property ProcessName() As String
        Get
            If ApplicationType.EvtaRioServer <> TrayApplicationStarter.ApplicationType Then
                Return "SytariaServerAdmin"
            Else
                Return "EvtaRioServerAdmin"
            End If
        End Get
    End Property

    Private Sub TrayIconForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Try
            ' In the designer none of the runtime setup below applies, so it returns at once.
            If Me.DesignMode() Then
                Return
            End If

            Me.NotifyIconApplication.Icon = My.Resources.ServerAlt
            Me.ToolStripMenuItemOpenTray.Image = My.Resources.ServerAlt16
            Me.TitleToolStripMenuItem.Image = My.Resources.ServerAlt16
            Me.ToolStripMenuItemServiceControlPanel.Image = My.Resources.SettingsAlt16
            Me.ToolStripMenuItemRestartServiceTray.Image = My.Resources.Restart16
            Me.ToolStripMenuItemStartServicerTray.Image = My.Resources.Play16
            Me.ToolStripMenuItemStopServiceTray.Image = My.Resources.Stop16
            Me.ToolStripMenuItemSettingsTray.Image = My.Resources.Settings16
            Me.ToolStripMenuItemServiceLogTray.Image = My.Resources.WriteNote16
            Me.ToolStripMenuItemAdminLogTray.Image = My.Resources.Log16
            Me.ToolStripMenuItemDBLogTray.Image = My.Resources.WriteNoteAlt16
            Me.HelpToolStripMenuItem.Image = My.Resources.Help16
            Me.ToolStripMenuItemExitTray.Image = My.Resources.Exit16
            Me.ToolStripMenuItemOpenAppFolder.Image = My.Resources.Folder16
            Me.ToolStripMenuItemSelectServiceTray.Image = My.Resources.ServiceAlt16

            cachedProcess.LockEnabled = True
            cachedProcess.MillisecondsTimeout = 30000
            Me.TitleToolStripMenuItem.BackColor = SystemColors.GradientInactiveCaption

            ' The form is kept out of sight and off the taskbar; VisibleChanged also hides it
            ' whenever it is shown, so only the notification icon appears.
            Me.WindowState = FormWindowState.Minimized
            Me.ShowInTaskbar = False

            'Get all the instance of the product installed
            'and initialize the menu accordingly.
            LoadInstalledServices()

            ' With no matching installed service there is nothing to control, so the tray exits.
            If Me.ToolStripMenuItemSelectServiceTray.DropDownItems.Count = 0 Then
                Application.Exit()
            End If

            'Retrive the last service connected to 
            'and initialize the service controller.
            If Not String.IsNullOrEmpty(TrayApplicationStarter.LastConnectedService) Then
                ' Setting DisplayName alone does not check that the service exists. Reading
                ' ServiceName forces the lookup and throws for an unknown name, which moves to the
                ' catch: it falls back to the first listed instance, checks it and stores it as
                ' the starter's choice.
                Try
                    ServiceControllerService.DisplayName = TrayApplicationStarter.LastConnectedService
                    Dim serName As String = ServiceControllerService.ServiceName
                Catch
                    ServiceControllerService.DisplayName = ToolStripMenuItemSelectServiceTray.DropDownItems(0).Tag

                    CType(ToolStripMenuItemSelectServiceTray.DropDownItems(0), ToolStripMenuItem).Checked = True
                    TrayApplicationStarter.LastConnectedService = ServiceControllerService.DisplayName
                End Try
            ElseIf Not String.IsNullOrEmpty(DACommonSettings.LastConnectedService) Then
                Try
                    ServiceControllerService.DisplayName = DACommonSettings.LastConnectedService
                    Dim serName As String = ServiceControllerService.ServiceName
                Catch
                    ServiceControllerService.DisplayName = ToolStripMenuItemSelectServiceTray.DropDownItems(0).Tag

                    CType(ToolStripMenuItemSelectServiceTray.DropDownItems(0), ToolStripMenuItem).Checked = True
                    DACommonSettings.LastConnectedService = ServiceControllerService.DisplayName
                End Try
            Else
                ' With no saved choice, the product's default instance name is used, and a failure
                ' to save it is ignored.
                Me.ServiceControllerService.DisplayName = If(ApplicationType.EvtaRioServer = TrayApplicationStarter.ApplicationType, "EvtaRio Server Service", "Sytaria Server")
                Try
                    DACommonSettings.LastConnectedService = Me.ServiceControllerService.DisplayName
                Catch
                End Try
            End If

            ' The submenu is loaded a second time so its check mark matches the service chosen
            ' above; the first load ran before DisplayName was set.
            TitleToolStripMenuItem.Text = Me.ProductDisplayName
            'Load installed Services
            LoadInstalledServices()

            'Refresh Service Status
            RefreshServiceStatus()

            HandleRestartEvents()

        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only the first flag that is set, in this order, is acted on. Its handler is called directly
    ''' with Me as sender, exactly as if the menu item had been clicked.
    ''' </summary>
    Private Sub HandleRestartEvents()
        If TrayApplicationStarter.StartService Then
            ToolStripMenuItemStartServicerTray_Click(Me, EventArgs.Empty)
        ElseIf TrayApplicationStarter.StopService Then
            ToolStripMenuItemStopServiceTray_Click(Me, EventArgs.Empty)
        ElseIf TrayApplicationStarter.RestartService Then
            ToolStripMenuItemRestartServiceTray_Click(Me, EventArgs.Empty)
        ElseIf TrayApplicationStarter.OpenServiceCP Then
            ToolStripMenuItemServiceControlPanel_Click(Me, EventArgs.Empty)
        ElseIf TrayApplicationStarter.OpenSettingsForm Then
            ToolStripMenuItemSettingsTray_Click(Me, EventArgs.Empty)
        ElseIf TrayApplicationStarter.OpenDBLog Then
            ToolStripMenuItemDBLogTray_Click(Me, EventArgs.Empty)
        ElseIf TrayApplicationStarter.OpenMainDialog Then
            ToolStripMenuItemOpenTray_Click(Me, EventArgs.Empty)
        ElseIf TrayApplicationStarter.OpenServiceLog Then
            ToolStripMenuItemServiceLogTray_Click(Me, EventArgs.Empty)
        ElseIf TrayApplicationStarter.OpenAdminLog Then
            ToolStripMenuItemAdminLogTray_Click(Me, EventArgs.Empty)
        Else
            'do nothing
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the instance submenu from scratch. It adds one checkable item per service whose
    ''' display name starts with the product prefix, sorted by service name, with the display name
    ''' as both Text and Tag; selection code reads Tag because the Opening handler rewrites Text.
    ''' </summary>
    Private Sub LoadInstalledServices()
        ToolStripMenuItemSelectServiceTray.DropDownItems.Clear()

        Dim prefix As String = If(ApplicationType.EvtaRioServer = TrayApplicationStarter.ApplicationType, "EvtaRio Server Service", "Sytaria Server")

        'do iteracii za nasata aplikazija
        For Each service As ServiceController In From service1 As ServiceController In ServiceController.GetServices() _
                                                    Where service1.DisplayName.StartsWith(prefix) _
                                                    Order By service1.ServiceName _
                                                    Select service1

            Dim menuServiceItem = New ToolStripMenuItem()
            menuServiceItem.CheckOnClick = True
            AddHandler menuServiceItem.Click, AddressOf menuItem_Click
            menuServiceItem.Text = service.DisplayName
            menuServiceItem.Tag = service.DisplayName
            ' The comparison uses ToUpper, so a saved name that differs only in case still marks
            ' the right item.
            menuServiceItem.Checked = service.DisplayName.ToUpper() = ServiceControllerService.DisplayName.ToUpper()
            ToolStripMenuItemSelectServiceTray.DropDownItems.Add(menuServiceItem)
        Next

        ' With one instance there is nothing to choose, so the submenu is hidden, but its single
        ' item still serves as the fallback elsewhere.
        ToolStripMenuItemSelectServiceTray.Visible = ToolStripMenuItemSelectServiceTray.DropDownItems.Count > 1
    End Sub

    ''' <summary>
    ''' CheckOnClick toggles the clicked item before Click fires, so the count reflects the new
    ''' state. For example, with A checked, clicking B gives a count of 2. If admin processes are
    ''' running and the user answers No, B is unchecked again and A stays selected. Clicking an
    ''' already-checked A unchecks it, giving 0, which skips the prompt and checks A again below.
    ''' </summary>
    Private Sub menuItem_Click(sender As Object, e As EventArgs)
        Try
            Dim checkedCount As Integer = 0
            Dim currentItem As ToolStripMenuItem = TryCast(sender, ToolStripMenuItem)

            For Each item In ToolStripMenuItemSelectServiceTray.DropDownItems
                If item.Checked Then
                    checkedCount += 1
                End If
            Next

            If checkedCount > 0 Then
                ' Any admin process on the machine, whoever started it, triggers the confirmation.
                Dim processList = Process.GetProcessesByName(ProcessName)

                If processList.Count > 0 Then
                    Dim message = MessageBox.Show("Are you sure you want to close all open forms and load the selected service data?", ProductDisplayName, MessageBoxButtons.YesNo, MessageBoxIcon.[Exclamation], MessageBoxDefaultButton.Button2)
                    If message = Windows.Forms.DialogResult.Yes Then

                        ' Answering Yes closes only the cached windows other than the main one;
                        ' the main admin window stays open.
                        processList = GetProcessListExceptMain
                        CloseAllProcesses(processList)

                    Else
                        If checkedCount > 1 Then
                            currentItem.Checked = False
                        End If
                        Return
                    End If
                End If

                ' Every check is cleared here and only the clicked item is checked below, so
                ' exactly one item ends up checked.
                For Each item In ToolStripMenuItemSelectServiceTray.DropDownItems
                    item.Checked = False
                Next
            End If

            currentItem.Checked = True
            ServiceControllerService.DisplayName = currentItem.Tag
            ' The saved setting must be written before the refresh, because RefreshServiceStatus
            ' switches back to whatever LastConnectedService holds.
            DACommonSettings.LastConnectedService = currentItem.Tag

            RefreshServiceStatus()
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on every timer tick and after each change of instance. It first follows the saved
    ''' instance and exits if the tray icon is switched off. It then sets the title and tooltip and
    ''' enables the service items for the current status.
    ''' </summary>
    Private Sub RefreshServiceStatus()
        DACommonSettings.ClearCache()

        ' When the saved instance differs from the tracked one (ignoring case), tracking switches
        ' to it. It is checked through ServiceName, falls back to the first menu item on failure,
        ' and the submenu is rebuilt to move the check mark.
        If ServiceControllerService.DisplayName.ToLower() <> DACommonSettings.LastConnectedService.ToLower() Then
            Try
                ServiceControllerService.DisplayName = DACommonSettings.LastConnectedService
                Dim serName As String = Me.ServiceControllerService.ServiceName
            Catch
                ServiceControllerService.DisplayName = ToolStripMenuItemSelectServiceTray.DropDownItems(0).Tag
            End Try

            LoadInstalledServices()
        End If

        ' Turning the tray icon setting off closes this tray at the next refresh.
        If Not DACommonSettings.ShowTrayIcon Then
            Application.Exit()
            Exit Sub
        End If

        ' ServiceController caches Status after the first read, so without Refresh the menu would
        ' never see a state change.
        ServiceControllerService.Refresh()

        If (TrayApplicationStarter.ApplicationType = ApplicationType.EvtaRioServer) Then
            ' Example: "EvtaRio Server Service" becomes "evtario server service", then "evtario
            ' server" (every "service" is removed), then "Evtario Server", then "EvtaRio
            ' Server".
            TitleToolStripMenuItem.Text = ServiceControllerService.DisplayName.ToLower().Replace("service", "").Trim()
            TitleToolStripMenuItem.Text = USCultureInfo.TextInfo.ToTitleCase(TitleToolStripMenuItem.Text).Replace("Evtario", "EvtaRio")
        Else
            TitleToolStripMenuItem.Text = ServiceControllerService.DisplayName
            TitleToolStripMenuItem.Text = USCultureInfo.TextInfo.ToTitleCase(TitleToolStripMenuItem.Text)
        End If
        ' The tooltip always shows the same text as the title item.
        NotifyIconApplication.Text = TitleToolStripMenuItem.Text

        'Enable or disable menu item based on status
        If ServiceControllerService.Status = ServiceControllerStatus.Running Then
            EnableRestartServiceItem(True)
            EnableStartServiceItem(False)
            EnableStopServiceItem(True)
            Me.ToolStripMenuItemServiceLogTray.Enabled = True
        ElseIf ServiceControllerService.Status = ServiceControllerStatus.Stopped Then
            EnableRestartServiceItem(False)
            EnableStartServiceItem(True)
            EnableStopServiceItem(False)
            Me.ToolStripMenuItemServiceLogTray.Enabled = False
        Else
            EnableRestartServiceItem(False)
            EnableStartServiceItem(False)
            EnableStopServiceItem(False)
            Me.ToolStripMenuItemServiceLogTray.Enabled = False
        End If
    End Sub

    Private Sub EnableStartServiceItem(ByVal enable As Boolean)
        ToolStripMenuItemStartServicerTray.Enabled = enable
    End Sub

    Private Sub EnableRestartServiceItem(ByVal enable As Boolean)
        ToolStripMenuItemRestartServiceTray.Enabled = enable
    End Sub

    Private Sub EnableStopServiceItem(ByVal enable As Boolean)
        ToolStripMenuItemStopServiceTray.Enabled = enable
    End Sub

    ''' <summary>
    ''' The result is computed once per process; Nothing means it has not been computed yet.
    ''' </summary>
    Private Shared IsUserAdminField As Boolean?

    Protected Shared ReadOnly Property IsUserAdmin() As Boolean
        Get
            If Not IsUserAdminField.HasValue Then

                ' Windows versions with a major number below 6 have no elevation types, so the
                ' user is taken to be an administrator.
                If Environment.OSVersion.Version.Major < 6 Then
                    IsUserAdminField = True
                Else

                    Dim elType As TOKEN_ELEVATION_TYPE = ProcessPrivilege.GetProcessElevationType(Process.GetCurrentProcess().Handle)
                    Select Case elType
                        ' Default and Full count as administrator; any other type, such as a
                        ' limited token, does not.
                        Case TOKEN_ELEVATION_TYPE.TokenElevationTypeDefault, TOKEN_ELEVATION_TYPE.TokenElevationTypeFull
                            IsUserAdminField = True
                            Exit Select
                        Case Else
                            IsUserAdminField = False
                            Exit Select
                    End Select
                End If
            End If

            Return IsUserAdminField.Value
        End Get
    End Property

    ''' <summary>
    ''' When not elevated, it starts this executable again with the "runas" verb and exits. It then
    ''' returns False so the caller skips its action. If the elevation prompt is refused,
    ''' Process.Start throws; the error is logged, the tray keeps running and False is still
    ''' returned.
    ''' </summary>
    Protected Function LaunchMeAsAdmin(ByVal parameter As String) As Boolean
        If Not IsUserAdmin Then
            Try
                Dim info As New ProcessStartInfo()
                info.FileName = Application.ExecutablePath
                ' The arguments are the whole current command line, then the parameter with "t"
                ' appended, then -s and the quoted display name. For example, "-start" with
                ' instance X gives: <command line> -startt -s"X".
                info.Arguments = Environment.CommandLine & " " & parameter + "t -s""" & Me.ServiceControllerService.DisplayName & """"
                info.Verb = "runas"
                Process.Start(info)
                Application.Exit()
                'close
            Catch ex As Exception
                DALogReport.WriteLine(ex)
            End Try
        End If

        ' Returns the cached value, so after an elevated copy is started this still returns False.
        Return IsUserAdmin
    End Function

    ''' <summary>
    ''' The cache key is the command line plus the parameter plus "-ws" and the display name. For
    ''' example, "-openmain" for "Sytaria Server" ends in: -openmain "-wsSytaria Server". One
    ''' window is kept per form and instance.
    ''' </summary>
    Private Sub LaunchAdminExe(ByVal parameter As String)
        Dim cachedProcessKey As String
        Dim foundAt As Integer = -1

        ' The launch only goes ahead when elevated; otherwise LaunchMeAsAdmin has already
        ' restarted the tray.
        If LaunchMeAsAdmin(parameter) Then
            cachedProcessKey = Environment.CommandLine & " " & parameter + " ""-ws" & Me.ServiceControllerService.DisplayName & """"

            foundAt = Me.cachedProcess.BinarySearch(cachedProcessKey)
            ' A cached process that has exited is removed, so the steps below start a fresh one
            ' instead of restoring a dead window.
            If foundAt >= 0 AndAlso Me.cachedProcess(foundAt).Value.HasExited Then
                Me.cachedProcess.RemoveAt(foundAt)
                foundAt = -1
            End If

            If foundAt < 0 Then
                ' The instance is saved before launch, keeping the setting that
                ' RefreshServiceStatus follows in line with the window being opened.
                DACommonSettings.LastConnectedService = ServiceControllerService.DisplayName

                Dim info As New ProcessStartInfo()
                ' The admin executable is looked for in the same folder as this executable.
                info.FileName = Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), Me.AdminFileName)

                'Adminitrative right if admin.exe
                info.Arguments = cachedProcessKey
                Dim oSVersion As Version = Environment.OSVersion.Version
                ' On major version 6 and later the admin executable is started with the elevation
                ' verb.
                If oSVersion.Major >= 6 Then
                    info.Verb = "runas"
                End If

                Dim app As New Process()
                app.StartInfo = info
                app.Start()
                ' BinaryAdd inserts the entry at its sorted position, which later BinarySearch
                ' calls depend on.
                Me.cachedProcess.BinaryAdd(New MapItem(Of String, Process)(cachedProcessKey, app))
            Else
                ' A running process with no main window title cannot be found by FindWindow, so
                ' nothing is restored in that case.
                If Not String.IsNullOrEmpty(Me.cachedProcess(foundAt).Value.MainWindowTitle) Then
                    'restore window
                    Dim processWindowHandle As IntPtr = User32.FindWindow(Nothing, Me.cachedProcess(foundAt).Value.MainWindowTitle)
                    If processWindowHandle <> IntPtr.Zero Then
                        User32.ShowWindow(processWindowHandle, User32.ShowWindowFlags.Restore) 'restore minimized instance.
                        User32.SetForegroundWindow(processWindowHandle)
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub ToolStripMenuItemDBLogTray_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripMenuItemDBLogTray.Click
        Try
            ' A result of zero or less is taken to mean that no window with the generated title
            ' was restored, so a new admin process is launched.
            Dim successRetVal As Integer = RestoreAndActivateWindow(ServerForm.ActiveLog)
            If successRetVal <= 0 Then
                LaunchAdminExe("-dblog")
            End If
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Gives the product name used as the prefix of the admin session log file.
    ''' </summary>
    Private Function GetAdminNameWithSpaces() As String
        If TrayApplicationStarter.ApplicationType = ApplicationType.SytariaServer Then
            Return "Sytaria Server"
        Else
            Return "EvtaRio Server"
        End If
    End Function

    Private Sub ToolStripMenuItemAdminLogTray_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripMenuItemAdminLogTray.Click
        Try
            ' There is no separator between the parts, for example "Sytaria
            ' ServerAdminSession.log". Process.Start opens it with the program associated with the
            ' file type.
            Dim logFilePath As String = Path.Combine(Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().Location), GetAdminNameWithSpaces() & "AdminSession.log")
            Process.Start(logFilePath)
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    Private Sub ToolStripMenuItemServiceLogTray_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripMenuItemServiceLogTray.Click
        Try
            ' Only the part after the first "-" is used. For example, "Sytaria Server-Second"
            ' gives "SecondService.log", and a name with no "-" gives
            ' "DefaultInstanceService.log".
            Dim problemProductDisplayName = ProductDisplayName().Split("-"c)
            Dim logFilePath As String = Path.Combine(Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().Location), (If(problemProductDisplayName.Length > 1, problemProductDisplayName(1), "DefaultInstance")) & "Service.log")
            Process.Start(logFilePath)
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    Private Sub ToolStripMenuItemSettingsTray_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripMenuItemSettingsTray.Click
        Try
            Dim successRetVal As Integer = RestoreAndActivateWindow(ServerForm.Settings)
            If successRetVal <= 0 Then
                LaunchAdminExe("-opensettings")
            End If
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    Private Sub ToolStripMenuItemOpenTray_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripMenuItemOpenTray.Click, NotifyIconApplication.DoubleClick, TitleToolStripMenuItem.Click
        Try
            Dim successRetVal As Integer = RestoreAndActivateWindow(ServerForm.Main)
            If successRetVal <= 0 Then
                LaunchAdminExe("-openmain")
            End If
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    Private Sub ToolStripMenuItemServiceControlPanel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripMenuItemServiceControlPanel.Click
        Try
            Dim successRetVal As Integer = RestoreAndActivateWindow(ServerForm.ServiceControlPanel)
            If successRetVal <= 0 Then
                LaunchAdminExe("-openservicecp")
            End If
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The display name is made to match the title text built in RefreshServiceStatus. It also
    ''' feeds the window title searched for in RestoreAndActivateWindow, so changing this casing
    ''' changes which existing windows are found.
    ''' </summary>
    Public ReadOnly Property ProductDisplayName() As String
        Get
            Dim name As String
            If TrayApplicationStarter.ApplicationType = ApplicationType.EvtaRioServer Then
                name = ServiceControllerService.DisplayName.ToLower().Replace("service", "").Trim()
                name = USCultureInfo.TextInfo.ToTitleCase(name).Replace("Evtario", "EvtaRio")
            Else
                name = ServiceControllerService.DisplayName()
                name = USCultureInfo.TextInfo.ToTitleCase(name)
            End If
            Return name
        End Get
    End Property

    Public Function RestoreAndActivateWindow(ByVal wnd As ServerForm) As Integer
        ' The title is generated from the form kind and the product display name, with Nothing as
        ' the third argument, and the restore is left to ApplicationStarter.
        Return ApplicationStarter.RestoreAndActivateWindow(CommonData.GenerateWindowTitle(wnd, ProductDisplayName, Nothing))
    End Function

    Private Sub ToolStripMenuItemStartServicerTray_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripMenuItemStartServicerTray.Click
        Try
            ' Starting is only tried from Stopped. Start does not wait for the service, so the
            ' menu items change when a later refresh sees the new state.
            If ServiceControllerService.Status = ServiceControllerStatus.Stopped Then
                If LaunchMeAsAdmin("-start") Then
                    ServiceControllerService.Start()
                End If
            End If
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    Private Sub TimerCheckServiceState_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles TimerCheckServiceState.Tick
        Try
            ' Exceptions are logged here, so a failing refresh does not end the timer's ticks.
            RefreshServiceStatus()
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    Private Sub ToolStripMenuItemStopServiceTray_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripMenuItemStopServiceTray.Click
        Try
            ' Stopping is only tried from Running; as with Start, the menu updates at a later
            ' refresh.
            If ServiceControllerService.Status = ServiceControllerStatus.Running Then
                If LaunchMeAsAdmin("-stop") Then
                    ServiceControllerService.[Stop]()
                End If
            End If
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    Private Sub ToolStripMenuItemRestartServiceTray_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripMenuItemRestartServiceTray.Click
        Try
            ' IsBusy is checked because RunWorkerAsync throws if the worker is already running.
            If ServiceControllerService.Status <> ServiceControllerStatus.Running OrElse Me.BackgroundWorkerRestartService.IsBusy Then
                Return
            End If

            If Not LaunchMeAsAdmin("-restart") Then
                Return
            End If

            Me.BackgroundWorkerRestartService.RunWorkerAsync()
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    Private Sub BackgroundWorkerRestartService_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorkerRestartService.DoWork
        ' The restart runs on a worker thread so the tray menu stays responsive. Any exception is
        ' captured into e.Error and logged on completion.
        Me.ServiceControllerService.Restart()
    End Sub

    Private Sub BackgroundWorkerRestartService_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorkerRestartService.RunWorkerCompleted
        ' Nothing is refreshed once the form is disposed, has no window handle, or the work was
        ' cancelled.
        If Me.IsDisposed Then
            Return
        ElseIf e.Cancelled Then
            Return
        ElseIf Not Me.IsHandleCreated Then
            Return
        End If

        ' When the event arrives off the UI thread, it is posted back to the UI thread before any
        ' control is touched.
        If Me.InvokeRequired Then
            Me.BeginInvoke(New EventHandler(AddressOf Me.BackgroundWorkerRestartService_RunWorkerCompleted), New Object() {sender, e})
        Else
            RefreshServiceStatus()

            ' The status is refreshed even after a failed restart, so the menu shows whatever
            ' state the service reached.
            If e.Error IsNot Nothing Then
                DALogReport.WriteLine(e.Error)
            End If
        End If
    End Sub

    Private Sub TrayIconForm_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged
        Try
            ' The form exists only to host the icon, menu, timer and worker, so it is hidden each
            ' time it becomes visible.
            If Me.Visible Then
                Me.Visible = False
            End If
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    Private Sub HelpToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles HelpToolStripMenuItem.Click
        Try
            ' The help file is chosen by application type from the executable's folder and opened
            ' at its introduction topic.
            Dim chmFilePath As String = Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), If(TrayApplicationStarter.ApplicationType = ApplicationType.EvtaRioServer, "EvtaRioServerHelp.chm", "SytariaServerHelp.chm"))
            CommonData.OpenHelp("introduction.htm", chmFilePath)
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    Private Sub ToolStripMenuItemOpenAppFolder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripMenuItemOpenAppFolder.Click
        Try
            ' Opens the executable's folder with the shell's default handler.
            Process.Start(Path.GetDirectoryName(Application.ExecutablePath))
        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Each time the menu opens, the status is shown next to each instance, for example "Sytaria
    ''' Server(Running)". The text is rebuilt from Tag every time, so the status is never appended
    ''' twice.
    ''' </summary>
    Private Sub ContextMenuStripNotificationArea_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStripNotificationArea.Opening
        Try
            ' One controller is reused for every item by changing DisplayName. Refresh is needed
            ' after each change, so Status is read for the new service rather than from the cache.
            Using localServiceController As New ServiceController()

                ' Each item is cast to ToolStripMenuItem, which holds for the items
                ' LoadInstalledServices adds. If a listed service has been removed, reading Status
                ' throws; the loop stops there and the remaining items keep their old text.
                For Each menuitem As ToolStripMenuItem In ToolStripMenuItemSelectServiceTray.DropDownItems
                    localServiceController.DisplayName = menuitem.Tag.ToString()
                    localServiceController.Refresh()

                    menuitem.Text = localServiceController.DisplayName & "(" & localServiceController.Status.ToString() & ")"
                Next
            End Using

        Catch ex As Exception
            DALogReport.WriteLine(ex)
        End Try
    End Sub
End Class
