Imports HelperLibrary

''' <summary>
''' The admin program's start flags, read from its command line, and the restoring of a window that
''' is already open.
''' </summary>
Public Class ApplicationStarter
    Public Shared Property OpenMain As Boolean
    Public Shared Property OpenSettingsForm As Boolean
    Public Shared Property OpenDBLog As Boolean
    Public Shared Property OpenServiceCP As Boolean
    Public Shared Property OpenServiceLog As Boolean
    Public Shared Property OpenAdminLog As Boolean
    Public Shared Property SuperUser As Boolean
    Public Shared Property IsMinimized As Boolean
    Public Shared Property ServiceInstancesCount As Integer
    Public Shared Property ServiceDisplayName As String
    ''' <summary>"start", "stop" or "restart" when the command line asks for that, else Nothing.</summary>
    Public Shared Property ServiceAction As String

    ''' <summary>
    ''' Reads the switches: -openmain, -opensettings, -openservicecp, -dblog, -servicelog,
    ''' -adminlog, -superuser, -minimized, -start, -stop, -restart, -ws&lt;display name&gt; and
    ''' -x&lt;display name with | for each space&gt;. Other arguments are passed over.
    ''' </summary>
    Public Shared Sub ParseCommandLine(ByVal args As IEnumerable(Of String))
        For Each argument As String In args
            Dim arg As String = argument.Trim().Trim(""""c)
            Select Case arg.ToLowerInvariant()
                Case "-openmain"
                    OpenMain = True
                Case "-opensettings"
                    OpenSettingsForm = True
                Case "-openservicecp"
                    OpenServiceCP = True
                Case "-dblog"
                    OpenDBLog = True
                Case "-servicelog"
                    OpenServiceLog = True
                Case "-adminlog"
                    OpenAdminLog = True
                Case "-superuser"
                    SuperUser = True
                Case "-minimized"
                    IsMinimized = True
                Case "-start", "-stop", "-restart"
                    ServiceAction = arg.Substring(1).ToLowerInvariant()
                Case Else
                    If arg.StartsWith("-ws", StringComparison.OrdinalIgnoreCase) Then
                        ServiceDisplayName = arg.Substring(3).Trim(""""c)
                    ElseIf arg.StartsWith("-x", StringComparison.OrdinalIgnoreCase) Then
                        ServiceDisplayName = arg.Substring(2).Replace("|"c, " "c)
                    End If
            End Select
        Next
    End Sub

    Public Shared Function RestoreAndActivateWindow(ByVal wnd As ServerForm) As Integer
        Return RestoreAndActivateWindow(CStr(CommonData.GenerateWindowTitle(wnd)))
    End Function

    ''' <summary>
    ''' Restores and brings forward the top-level window with this title, in this program or in
    ''' another; returns a positive number when there was one, 0 when there is none.
    ''' </summary>
    Public Shared Function RestoreAndActivateWindow(ByVal title As String) As Integer
        Dim own As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Text = title AndAlso Not f.IsDisposed)
        If own IsNot Nothing Then
            If own.WindowState = FormWindowState.Minimized Then own.WindowState = FormWindowState.Normal
            own.Show()
            own.Activate()
            Return 1
        End If
        Dim other As IntPtr
        Try
            other = User32.FindWindow(Nothing, title)
        Catch ex As DllNotFoundException
            Return 0
        End Try
        If other = IntPtr.Zero Then Return 0
        User32.ShowWindow(other, User32.ShowWindowFlags.Restore)
        User32.SetForegroundWindow(other)
        Return 1
    End Function
End Class
