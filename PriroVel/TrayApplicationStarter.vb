' Entry point for a tray program. It turns command-line switches into shared flags and a server
' type, then uses a named mutex per server type so only one copy runs per session. Inside that
' lock it picks a log file name, sets the settings registry root and runs the tray form until it
' closes. The flags are shared state for other code to read, so they are set before the form
' starts. Parsing must come before the mutex is created, because the mutex name depends on the
' parsed server type.
Imports DACommon
Imports System.Threading
Imports System.IO
Imports System.Windows.Forms
Imports PriroVel.My

Public Class TrayApplicationStarter
    Public Shared Property OpenAdminLog As Boolean
    Public Shared Property OpenServiceLog As Boolean
    Public Shared Property OpenServiceCP As Boolean
    Public Shared Property LastConnectedService As String
    Public Shared Property OpenSettingsForm As Boolean
    Public Shared Property OpenDBLog As Boolean

#Region "ServiceCFG"
    Public Shared Property StartService As Boolean
    Public Shared Property StopService As Boolean
    Public Shared Property RestartService As Boolean
#End Region

    Public Shared Property OpenMainDialog As Boolean

    Public Shared Property ApplicationType As ApplicationType
    Public Shared Property ServiceInstancesCount As Integer

    ''' <summary>
    ''' All members are shared, so the private constructor stops callers from creating instances.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Switches are lowercased first, so they ignore case, and unknown ones are skipped. The exact
    ''' matches must come before the "-s" prefix test, or "-startt" would set LastConnectedService
    ''' to "tartt". If a "-t" or "-s" switch is given twice, the last one wins.
    ''' </summary>
    Private Shared Sub ParseParameters(args() As String)
        For Each parameter As String In args
            Try
                parameter = parameter.ToLower
                If parameter = "-opensettingst" Then
                    OpenSettingsForm = True
                ElseIf parameter = "-openmaint" Then
                    OpenMainDialog = True
                ElseIf parameter = "-startt" Then
                    StartService = True
                ElseIf parameter = "-stopt" Then
                    StopService = True
                ElseIf parameter = "-restartt" Then
                    RestartService = True
                ElseIf parameter = "-dblogt" Then
                    OpenDBLog = True
                ElseIf parameter = "-openservicecpt" Then
                    OpenServiceCP = True
                ElseIf parameter.StartsWith("-t") Then
                    ' Any "-t" value not starting with "sytaria" selects EvtaRioServer, so
                    ' "-tfoo" does too.
                    ApplicationType = If(parameter.Substring(2).StartsWith("sytaria"), PriroVel.ApplicationType.SytariaServer, PriroVel.ApplicationType.EvtaRioServer)
                ElseIf parameter = "-servicelogt" Then
                    OpenServiceLog = True
                ElseIf parameter = "-adminlogt" Then
                    OpenAdminLog = True
                ElseIf parameter.StartsWith("-s") Then
                    ' "-sMyHost" stores "myhost", because the switch was lowercased above.
                    LastConnectedService = parameter.Substring(2)
                End If
            Catch ex As Exception
                DALogReport.WriteLine(ex)

            End Try
        Next
    End Sub

    <STAThread>
    Public Shared Sub Main(args() As String)
        Try
            Application.EnableVisualStyles()
            Application.SetCompatibleTextRenderingDefault(False)

            ServerAdminCommon.CatchUnhandledExceptions.StartCatch()

            ' With no arguments the program ends without taking the mutex or showing any window.
            If args.Length = 0 Then
                Return
            End If

            Dim createdNew As Mutex = Nothing
            Dim logNumber As Integer = 0

            ParseParameters(args)

            ' The "Local\" prefix scopes the name to the current session, so each server type gets
            ' its own lock.
            createdNew = New Mutex(False,
                                   "Local\" & ApplicationType.ToString())

            ' If another instance holds the mutex for a full second, this one exits without any
            ' message.
            If createdNew.WaitOne(1000) Then
                Try
                    ' When assigning a name throws, the next number is tried, e.g.
                    ' "SytariaServerTraySession.log", then "...1.log", up to "...20.log".
                    While logNumber >= 0 AndAlso logNumber <= 20
                        Try
                            DALogReport.FileName = Path.Combine(Application.UserAppDataPath,
                                                                String.Format("{0}TraySession{1}.log",
                                                                    ApplicationType.ToString(),
                                                                    If(logNumber = 0,
                                                                       String.Empty,
                                                                       logNumber.ToString())))
                            Exit While
                        Catch ex As Exception
                            logNumber += 1
                        End Try
                    End While

                    ' Only EvtaRioServer selects the EvtaRioServer key; every other type uses the
                    ' SytariaServer key.
                    DACommonSettings.LocalRoot = If(ApplicationType = ApplicationType.EvtaRioServer,
                                                    "HKEY_LOCAL_MACHINE\Software\Sytaria\EvtaRioServer\Admin",
                                                    "HKEY_LOCAL_MACHINE\Software\Sytaria\SytariaServer\Admin")

                    ' This blocks until the tray form's message loop ends, which keeps the mutex
                    ' held the whole time the program runs.
                    Application.Run(My.Forms.TrayIconForm)
                Catch ex As Exception
                    MessageBox.Show(ex.Message, ApplicationType.ToString(), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    ' Runs after a normal exit and after a shown error, so a later start can
                    ' acquire the mutex.
                    createdNew.ReleaseMutex()
                End Try
            End If
        Catch ex As Exception
            ' Failures outside the inner block are only logged; nothing is shown to the user.
            DALogReport.WriteLine(ex)
        End Try
    End Sub

End Class
