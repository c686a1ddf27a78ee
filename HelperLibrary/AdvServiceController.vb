Imports System.ServiceProcess
Imports Microsoft.Win32

''' <summary>How a Windows service starts; Unknown when it is not installed.</summary>
Public Enum ServiceStartupType
    Unknown = 0
    Automatic = 2
    Manual = 3
    Disabled = 4
End Enum

''' <summary>
''' A ServiceController that also restarts its service, reads and sets how it starts (the Start
''' value of the service's registry key), and describes its status in words.
''' </summary>
Public Class AdvServiceController
    Inherits ServiceController

    Private Const ServicesKey As String = "HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services\"

    Public Sub New()
    End Sub

    Public Sub New(ByVal serviceName As String)
        MyBase.New(serviceName)
    End Sub

    Public Property ServiceStartupType As ServiceStartupType
        Get
            Try
                Return CType(Convert.ToInt32(Registry.GetValue(ServicesKey & ServiceName, "Start", 0)), ServiceStartupType)
            Catch ex As InvalidOperationException
                Return ServiceStartupType.Unknown
            End Try
        End Get
        Set(ByVal value As ServiceStartupType)
            Registry.SetValue(ServicesKey & ServiceName, "Start", CInt(value), RegistryValueKind.DWord)
        End Set
    End Property

    Public ReadOnly Property StatusStr As String
        Get
            Select Case Status
                Case ServiceControllerStatus.Running
                    Return "Running"
                Case ServiceControllerStatus.Stopped
                    Return "Stopped"
                Case ServiceControllerStatus.Paused
                    Return "Paused"
                Case ServiceControllerStatus.StartPending
                    Return "Starting"
                Case ServiceControllerStatus.StopPending
                    Return "Stopping"
                Case ServiceControllerStatus.PausePending
                    Return "Pausing"
                Case Else
                    Return "Continuing"
            End Select
        End Get
    End Property

    ''' <summary>Stops the service, waits until it has stopped, starts it and waits until it runs.</summary>
    Public Sub Restart()
        Refresh()
        If Status <> ServiceControllerStatus.Stopped AndAlso Status <> ServiceControllerStatus.StopPending Then [Stop]()
        WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromMinutes(2))
        Start()
        WaitForStatus(ServiceControllerStatus.Running, TimeSpan.FromMinutes(2))
    End Sub
End Class
