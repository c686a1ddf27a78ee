' Adjusts the Windows service registration around an installer run for the service named by
' ServiceInstallerEvtaRioServer. Before installation, an existing registration is stopped if it is
' running and then removed with the system sc.exe tool. After installation, the service is started
' if it is stopped and given recovery settings through advapi32 calls. The enums, structures and
' Declare functions mirror the Win32 constants and layouts those calls need, and AfterInstall runs
' in a fixed order: open the manager, lock the database, open the service, configure it, then
' release everything in reverse. Errors in either handler are shown in a message box rather than
' rethrown, so the install itself carries on.
Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.ServiceProcess
Imports System.IO
Imports System.Threading
Imports HelperLibrary

<RunInstaller(True)> Partial Public Class ProjectInstaller
    Inherits System.Configuration.Install.Installer

    ''' <summary>
    ''' Selects which structure ChangeServiceConfig2A reads: 1 pairs with SERVICE_DESCRIPTION and 2
    ''' with SERVICE_FAILURE_ACTIONS, matching the two overloads declared below.
    ''' </summary>
    Public Enum InfoLevel
        SERVICE_CONFIG_DESCRIPTION = 1
        SERVICE_CONFIG_FAILURE_ACTIONS = 2
    End Enum

    'This enum defines the various service types.
    Public Enum ServiceType
        SERVICE_KERNEL_DRIVER = &H1
        SERVICE_FILE_SYSTEM_DRIVER = &H2
        SERVICE_WIN32_OWN_PROCESS = &H10
        SERVICE_WIN32_SHARE_PROCESS = &H20
        SERVICE_INTERACTIVE_PROCESS = &H100
        ''' <summary>
        ''' &amp;HFFFFFFFF is an Integer literal equal to -1, the same value as SERVICE_NO_CHANGE,
        ''' which tells ChangeServiceConfig to leave this setting as it is.
        ''' </summary>
        SERVICETYPE_NO_CHANGE = &HFFFFFFFF
    End Enum

    Public Enum ServiceStartType
        SERVICE_BOOT_START = &H0
        SERVICE_SYSTEM_START = &H1
        SERVICE_AUTO_START = &H2
        SERVICE_DEMAND_START = &H3
        SERVICE_DISABLED = &H4
        SERVICESTARTTYPE_NO_CHANGE = &HFFFFFFFF
    End Enum

    Public Enum ServiceErrorControl As Integer
        SERVICE_ERROR_IGNORE = &H0
        SERVICE_ERROR_NORMAL = &H1
        SERVICE_ERROR_SEVERE = &H2
        SERVICE_ERROR_CRITICAL = &H3
        msidbServiceInstallErrorControlVital = &H8000
        SERVICEERRORCONTROL_NO_CHANGE = &HFFFFFFFF
    End Enum

    Public Enum ServiceControlAccepted
        SERVICE_ACCEPT_STOP = &H1
        SERVICE_ACCEPT_PAUSE_CONTINUE = &H2
        SERVICE_ACCEPT_SHUTDOWN = &H4
        SERVICE_ACCEPT_PARAMCHANGE = &H8
        SERVICE_ACCEPT_NETBINDCHANGE = &H10
        SERVICE_ACCEPT_HARDWAREPROFILECHANGE = &H20
        SERVICE_ACCEPT_POWEREVENT = &H40
        SERVICE_ACCEPT_SESSIONCHANGE = &H80
    End Enum
    Public Enum ServiceState
        SERVICE_STOPPED = &H1
        SERVICE_START_PENDING = &H2
        SERVICE_STOP_PENDING = &H3
        SERVICE_RUNNING = &H4
        SERVICE_CONTINUE_PENDING = &H5
        SERVICE_PAUSE_PENDING = &H6
        SERVICE_PAUSED = &H7
    End Enum


    Public Enum ServiceStateRequest
        SERVICE_ACTIVE = &H1
        SERVICE_INACTIVE = &H2
        ''' <summary>
        ''' Combines both flags: 1 Or 2 gives 3.
        ''' </summary>
        SERVICE_STATE_ALL = (SERVICE_ACTIVE Or SERVICE_INACTIVE)
    End Enum

    'This enum defines the various control messages that can be sent to a service. 
    Public Enum ServiceControlType
        SERVICE_CONTROL_STOP = &H1
        SERVICE_CONTROL_PAUSE = &H2
        SERVICE_CONTROL_CONTINUE = &H3
        SERVICE_CONTROL_INTERROGATE = &H4
        SERVICE_CONTROL_SHUTDOWN = &H5
        SERVICE_CONTROL_PARAMCHANGE = &H6
        SERVICE_CONTROL_NETBINDADD = &H7
        SERVICE_CONTROL_NETBINDREMOVE = &H8
        SERVICE_CONTROL_NETBINDENABLE = &H9
        SERVICE_CONTROL_NETBINDDISABLE = &HA
        SERVICE_CONTROL_DEVICEEVENT = &HB
        SERVICE_CONTROL_HARDWAREPROFILECHANGE = &HC
        SERVICE_CONTROL_POWEREVENT = &HD
        SERVICE_CONTROL_SESSIONCHANGE = &HE
    End Enum

    Public Enum ServiceControlManagerType
        SC_MANAGER_CONNECT = &H1
        SC_MANAGER_CREATE_SERVICE = &H2
        SC_MANAGER_ENUMERATE_SERVICE = &H4
        SC_MANAGER_LOCK = &H8
        SC_MANAGER_QUERY_LOCK_STATUS = &H10
        SC_MANAGER_MODIFY_BOOT_CONFIG = &H20
        ''' <summary>
        ''' &amp;HF003F is STANDARD_RIGHTS_REQUIRED (&amp;HF0000) Or'd with all six rights above,
        ''' since &amp;H1 + &amp;H2 + &amp;H4 + &amp;H8 + &amp;H10 + &amp;H20 = &amp;H3F.
        ''' </summary>
        SC_MANAGER_ALL_ACCESS = &HF003F
    End Enum

    Public Enum ACCESS_TYPE
        SERVICE_QUERY_CONFIG = &H1
        SERVICE_CHANGE_CONFIG = &H2
        SERVICE_QUERY_STATUS = &H4
        SERVICE_ENUMERATE_DEPENDENTS = &H8
        SERVICE_START = &H10
        SERVICE_STOP = &H20
        SERVICE_PAUSE_CONTINUE = &H40
        SERVICE_INTERROGATE = &H80
        SERVICE_USER_DEFINED_CONTROL = &H100
        ''' <summary>
        ''' Evaluates to &amp;HF0000 Or &amp;H1FF = &amp;HF01FF; AfterInstall opens the service with
        ''' this mask so that the same handle may change its configuration.
        ''' </summary>
        SERVICE_ALL_ACCESS = ((STANDARD_RIGHTS_REQUIRED _
                        Or ACCESS_TYPE.SERVICE_QUERY_CONFIG _
                        Or ACCESS_TYPE.SERVICE_CHANGE_CONFIG _
                        Or ACCESS_TYPE.SERVICE_QUERY_STATUS _
                        Or ACCESS_TYPE.SERVICE_ENUMERATE_DEPENDENTS _
                        Or ACCESS_TYPE.SERVICE_START _
                        Or ACCESS_TYPE.SERVICE_STOP _
                        Or ACCESS_TYPE.SERVICE_PAUSE_CONTINUE _
                        Or ACCESS_TYPE.SERVICE_INTERROGATE _
                        Or ACCESS_TYPE.SERVICE_USER_DEFINED_CONTROL))
    End Enum

    ''' <summary>
    ''' Returns a lock value rather than a status; AfterInstall treats zero or less as failure and
    ''' later passes this same value to UnlockServiceDatabase.
    ''' </summary>
    Public Declare Function LockServiceDatabase Lib "advapi32.dll" Alias "LockServiceDatabase" (ByVal hSCManager As Integer) As Integer

    Public Declare Function UnlockServiceDatabase Lib "advapi32.dll" Alias "UnlockServiceDatabase" (ByVal hSCManager As Integer) As Boolean

    Public Const STANDARD_RIGHTS_REQUIRED As Integer = &HF0000
    ''' <summary>
    ''' &amp;H80000000 fits an Integer only as its most negative value, so the flag lives in the
    ''' sign bit.
    ''' </summary>
    Public Const GENERIC_READ As Integer = &H80000000
    Public Const ERROR_INSUFFICIENT_BUFFER As Integer = 122
    Public Const SERVICE_NO_CHANGE As Integer = (-1)


    Public Enum SC_ACTION_TYPE
        SC_ACTION_NONE = 0
        SC_ACTION_RESTART = 1
        SC_ACTION_REBOOT = 2
        SC_ACTION_RUN_COMMAND = 3
    End Enum

    ''' <summary>
    ''' Holds two 4-byte Integer fields, the enum being Integer-based, so Marshal.SizeOf gives 8
    ''' bytes per action; AfterInstall multiplies that size by three.
    ''' </summary>
    Public Structure SC_ACTION
        Public SCActionType As SC_ACTION_TYPE
        Public Delay As Integer
    End Structure

    Public Structure SERVICE_STATUS
        Public dwServiceType As Integer
        Public dwCurrentState As Integer
        Public dwControlsAccepted As Integer
        Public dwWin32ExitCode As Integer
        Public dwServiceSpecificExitCode As Integer
        Public dwCheckPoint As Integer
        Public dwWaitHint As Integer
    End Structure
    Public Structure QUERY_SERVICE_CONFIG

        Dim dwServiceType As Integer
        Dim dwStartType As Integer
        Dim dwErrorControl As Integer
        Dim lpBinaryPathName As String
        Dim lpLoadOrderGroup As String
        Dim dwTagId As Integer
        Dim lpDependencies As String
        Dim lpServiceStartName As String
        Dim lpDisplayName As String

    End Structure
    'Structure for holding the Description of the service.
    Public Structure SERVICE_DESCRIPTION
        Public lpDescription As String
    End Structure

    ' structure for holding the failure action ( for recovery options)
    Public Structure SERVICE_FAILURE_ACTIONS
        Public dwResetPeriod As Integer
        Public lpRebootMsg As String
        Public lpCommand As String
        Public cActions As Integer
        ''' <summary>
        ''' Holds the native address of the SC_ACTION block as an Integer; cActions must give how
        ''' many actions are stored at that address.
        ''' </summary>
        Public lpsaActions As Integer
    End Structure

    ''' <summary>
    ''' A Declare with no character set marshals strings as ANSI, which matches the A-suffixed entry
    ''' points declared here.
    ''' </summary>
    Declare Function ChangeServiceConfigA Lib "advapi32.dll" (ByVal hService As Integer, ByVal dwServiceType As ServiceType, ByVal dwStartType As Integer, ByVal dwErrorControl As Integer, ByVal lpBinaryPathName As String, ByVal lpLoadOrderGroup As String, ByVal lpdwTagId As Integer, ByVal lpDependencies As String, ByVal lpServiceStartName As String, ByVal lpPassword As String, ByVal lpDisplayName As String) As Boolean
    ''' <summary>
    ''' The two overloads share one entry point and the compiler picks between them by the structure
    ''' passed, so the InfoLevel argument must agree with that structure.
    ''' </summary>
    Declare Function ChangeServiceConfig2A Lib "advapi32.dll" (ByVal hService As Integer, ByVal dwInfoLevel As InfoLevel, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)> ByRef lpInfo As SERVICE_DESCRIPTION) As Boolean
    Declare Function ChangeServiceConfig2A Lib "advapi32.dll" (ByVal hService As Integer, ByVal dwInfoLevel As InfoLevel, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)> ByRef lpInfo As SERVICE_FAILURE_ACTIONS) As Boolean
    Declare Function OpenServiceA Lib "advapi32.dll" (ByVal hSCManager As Integer, ByVal lpServiceName As String, ByVal dwDesiredAccess As ACCESS_TYPE) As Integer
    Declare Function OpenSCManagerA Lib "advapi32.dll" (ByVal lpMachineName As String, ByVal lpDatabaseName As String, ByVal dwDesiredAccess As ServiceControlManagerType) As Integer
    Declare Function CloseServiceHandle Lib "advapi32.dll" (ByVal hSCObject As Integer) As Boolean
    Declare Function QueryServiceConfigA Lib "advapi32.dll" (ByVal hService As Integer, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)> ByRef lpServiceConfig As QUERY_SERVICE_CONFIG, ByVal cbBufSize As Integer, ByVal pcbBytesNeeded As Integer) As Boolean
    ''' <summary>
    ''' RtlMoveMemory copies ByteLen bytes; the SC_ACTION array is marshaled as a pointer to its
    ''' elements, which lets the managed array be copied into an unmanaged block.
    ''' </summary>
    Declare Sub CopyMemory Lib "kernel32.dll" Alias "RtlMoveMemory" (ByVal pDst As IntPtr, ByVal pSrc As SC_ACTION(), ByVal ByteLen As Integer)

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add initialization code after the call to InitializeComponent
    End Sub
    ''' <summary>
    ''' Runs before the new registration is created, clearing any existing service of the same name
    ''' so installation does not collide with it.
    ''' </summary>
    Private Sub ProjectInstaller_BeforeInstall(ByVal sender As System.Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles Me.BeforeInstall
        Try
            Dim AdvSVCCon As New AdvServiceController(ServiceInstallerEvtaRioServer.ServiceName)
            ' The stop and delete steps run only when the controller reports a startup type;
            ' otherwise this handler does nothing.
            If AdvSVCCon.ServiceStartupType <> Nothing Then
                ' No stop is requested when the service is already stopped or is stopping.
                If Not (AdvSVCCon.Status = ServiceProcess.ServiceControllerStatus.Stopped OrElse AdvSVCCon.Status = ServiceProcess.ServiceControllerStatus.StopPending) Then
                    AdvSVCCon.Stop()
                End If

                Dim p As System.Diagnostics.Process
                Dim psi As New System.Diagnostics.ProcessStartInfo

                p = New System.Diagnostics.Process

                ' Resolves sc.exe from the system folder rather than relying on the search path.
                psi.FileName = System.IO.Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.System), "sc.exe")
                psi.Arguments = "delete " & ServiceInstallerEvtaRioServer.ServiceName

                p.StartInfo = psi
                p.Start()
                ' Polls every 100 ms until sc.exe exits, so the old registration is removed before
                ' installation continues; the exit code is never read.
                While Not p.HasExited
                    Thread.Sleep(100)
                End While
                p.Dispose()
            End If

        Catch ex As Exception
            ' Showing the error is itself wrapped, so a failure to display it cannot abort the
            ' installer.
            Try
                HelperLibrary.AdvMessageBox.Show(ex)
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Runs after the registration exists, starts the service and sets its recovery actions; each
    ''' native resource is recorded in a local so the Finally block can release it.
    ''' </summary>
    Private Sub ProjectInstaller_AfterInstall(ByVal sender As System.Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles Me.AfterInstall
        Dim serviceManager As Integer = 0
        Dim servicedb As Integer = 0
        Dim service As Integer = 0
        Dim rc As Boolean = False

        Dim svcFail As SERVICE_FAILURE_ACTIONS = Nothing

        ' An upper bound of 2 gives three elements, indices 0 to 2.
        Dim ScAction(2) As SC_ACTION
        ' Starts at zero; the Finally block frees it whether or not allocation took place.
        Dim ptr As New IntPtr
        Try
            Dim AdvSVCCon As New AdvServiceController(ServiceInstallerEvtaRioServer.ServiceName)
            If AdvSVCCon.ServiceStartupType <> Nothing Then
                ' Only a Stopped service is started; a service in any pending state is left alone.
                If AdvSVCCon.Status = ServiceProcess.ServiceControllerStatus.Stopped Then
                    AdvSVCCon.Start()
                End If

                'Get a handle to the SCM database. 
                serviceManager = OpenSCManagerA(Nothing, Nothing, ServiceControlManagerType.SC_MANAGER_ALL_ACCESS)
                ' Handles are held as Integers here, so zero or a negative value counts as
                ' failure.
                If serviceManager <= 0 Then
                    Throw New Exception("Service Manager not openned.")
                Else
                    'lock the service database.
                    servicedb = LockServiceDatabase(serviceManager)
                    If servicedb <= 0 Then
                        Throw New Exception("Services manager in use.")
                    Else
                        'Open a handle to the service.
                        service = OpenServiceA(serviceManager, ServiceInstallerEvtaRioServer.ServiceName, ACCESS_TYPE.SERVICE_ALL_ACCESS)
                        If service <= 0 Then
                            Throw New Exception("Service handle cannot be opened")
                        Else

                            '//init the structure
                            svcFail.dwResetPeriod = 600 ' //note in seconds
                            ' ScAction.Length is 3, matching the three entries filled in below.
                            svcFail.cActions = ScAction.Length

                            ' Delays are in milliseconds, so each restart waits 20 seconds. The
                            ' first and second failures restart the service, and the third takes
                            ' no action; after 600 seconds (ten minutes) without a failure, the
                            ' count starts again from the first action.
                            ScAction(0).Delay = 20000
                            ScAction(0).SCActionType = SC_ACTION_TYPE.SC_ACTION_RESTART
                            ScAction(1).Delay = 20000
                            ScAction(1).SCActionType = SC_ACTION_TYPE.SC_ACTION_RESTART
                            ScAction(2).Delay = 20000
                            ScAction(2).SCActionType = SC_ACTION_TYPE.SC_ACTION_NONE

                            ' 8 bytes per SC_ACTION times 3 gives a 24-byte unmanaged block. It
                            ' must outlive the ChangeServiceConfig2A call, so it is freed only in
                            ' Finally.
                            ptr = System.Runtime.InteropServices.Marshal.AllocHGlobal(System.Runtime.InteropServices.Marshal.SizeOf(New SC_ACTION()) * 3)
                            CopyMemory(ptr, ScAction, System.Runtime.InteropServices.Marshal.SizeOf(New SC_ACTION()) * 3) ' //note that there are 3 actions.
                            svcFail.lpsaActions = ptr.ToInt32()

                            ' Uses the SERVICE_FAILURE_ACTIONS overload; the structure is passed
                            ' ByRef, so the native call receives its address along with the
                            ' pointer to the action block.
                            rc = ChangeServiceConfig2A(service, InfoLevel.SERVICE_CONFIG_FAILURE_ACTIONS, svcFail)
                            If Not rc Then
                                Throw New Exception("service cannot be modified for recovery options")
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Try
                HelperLibrary.AdvMessageBox.Show(ex)
            Catch
            End Try
        Finally
            ' Releases resources in reverse order of acquisition: the buffer, then the service
            ' handle, the database lock and finally the manager handle.
            Runtime.InteropServices.Marshal.FreeHGlobal(ptr)

            If service > 0 Then
                CloseServiceHandle(service)
            End If

            If servicedb > 0 Then
                ' Unlocks using the value returned by LockServiceDatabase, not the manager handle.
                UnlockServiceDatabase(servicedb)
            End If

            If serviceManager <> Nothing Then
                CloseServiceHandle(serviceManager)
            End If
        End Try
    End Sub
End Class
