' Shared state and helpers for a service administration UI: the current service controller, its
' named-pipe base address, the data-access object, privilege flags and single instances of the
' app's forms. SetServiceCommonData must run before anything that reads Controller, BaseUri,
' DataAccess or ServiceInfo, and ClearServiceCommonData resets most of that state. Each Open
' method reuses its form while it is not disposed, or creates it, then shows it. ServiceInfo
' lazily builds a WCF client and replaces it when the channel is unusable or points at another
' service.
Imports System.IO
Imports System.ServiceModel
Imports System.ServiceProcess
Imports System.Threading
Imports DACommon
Imports HelperLibrary

Public Module CommonData
    Private ServiceInfoField As ServiceInfoService.ServiceInfoClient
    Public MainFormObj As MainForm
    Private _dataAcess As CommonDataAccess
    Public CustomActions As ICustomActions
    Private ServiceSelectorObj As SelectServiceForm
    Public Controller As AdvServiceController
    Public BaseUri As Uri
    Private serviceFormObj As ServiceForm
    Private aboutFormObj As AboutForm
    Private settingFormObj As SettingsForm
    Private schedulesFormObj As SchedulesListForm
    Private splashFormObj As FormSplash
    Public SuperUser As Boolean
    Public SuperDebugMode As Boolean
    Private serviceStatusField As String = String.Empty

    Public Property ServiceStatus() As String
        Get
            Return serviceStatusField
        End Get
        Set(ByVal value As String)
            serviceStatusField = value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing unless the controlled service is Running, so callers must allow for Nothing.
    ''' Controller must already be set by SetServiceCommonData.
    ''' </summary>
    Public ReadOnly Property ServiceInfo() As ServiceInfoService.IServiceInfo
        Get
            If Controller.Status <> ServiceControllerStatus.Running Then
                Return Nothing
            End If

            ' The client is rebuilt when it is missing, Faulted, Closing or Closed, or when its
            ' listen URI no longer equals BaseUri plus "/ServiceInfo", for example after switching
            ' to another service. The old client is aborted rather than closed, since Close can
            ' throw on a faulted channel.
            If ServiceInfoField Is Nothing OrElse ServiceInfoField.State = CommunicationState.Faulted OrElse ServiceInfoField.State = CommunicationState.Closed OrElse ServiceInfoField.State = CommunicationState.Closing OrElse Not Equals(ServiceInfoField.Endpoint.ListenUri.AbsoluteUri, BaseUri.AbsoluteUri & "/ServiceInfo") Then
                If ServiceInfoField IsNot Nothing Then
                    ServiceInfoField.Abort()
                End If
                ServiceInfoField = New ServiceInfoService.ServiceInfoClient("DefaultEndPoint", BaseUri.AbsoluteUri & "/ServiceInfo")
            End If

            Return ServiceInfoField
        End Get
    End Property

    Public Event SettingFormClosed As EventHandler

    Public ReadOnly Property SplashForm() As FormSplash
        Get
            Return splashFormObj
        End Get
    End Property

    ''' <summary>
    ''' Builds the caption for a window kind and trims it. A missing product name falls back to
    ''' Application.ProductName and a missing service name to the controller's display name. For
    ''' Settings with no service and no controller, the title is the product name followed by "
    ''' Settings". Unlisted kinds use the enum member's name.
    ''' </summary>
    Public Function GenerateWindowTitle(ByVal wnd As ServerForm, Optional ByVal productName As String = Nothing, Optional ByVal serviceName As String = Nothing) As Object
        Dim formTitle As String
        Dim displayName As String
        If productName Is Nothing Then
            productName = Application.ProductName
        End If
        If serviceName Is Nothing AndAlso Controller IsNot Nothing Then
            serviceName = Controller.DisplayName
        End If
        Select Case wnd
            Case ServerForm.About
                formTitle = String.Format("About {0}", productName)
            Case ServerForm.ActiveLog
                ' CustomActions must be set whenever a service name is known, because this branch
                ' calls it.
                displayName = If(serviceName Is Nothing, productName, CustomActions.GetServiceName(serviceName))
                formTitle = String.Format("{0} Active Log", displayName)
            Case ServerForm.Main
                formTitle = If(serviceName Is Nothing, productName, CustomActions.GetServiceName(serviceName))
            Case ServerForm.SelectService
                formTitle = "Select Service"
            Case ServerForm.ServiceControlPanel
                formTitle = "Service Control Panel"
            Case ServerForm.Settings
                displayName = If(serviceName Is Nothing, productName, CustomActions.GetServiceName(serviceName))
                formTitle = String.Format("{0} Settings", displayName)
            Case Else
                formTitle = wnd.ToString()
        End Select
        Return formTitle.Trim()
    End Function

    Public Property ServiceSelectorForm() As SelectServiceForm
        Get
            Return ServiceSelectorObj
        End Get
        Set(ByVal value As SelectServiceForm)
            ServiceSelectorObj = value
        End Set
    End Property

    Public Sub OpenServiceForm()
        Try
            ' A positive result means RestoreAndActivateWindow already brought up a Service
            ' Control Panel window, so the local form is left alone.
            If ApplicationStarter.RestoreAndActivateWindow(ServerForm.ServiceControlPanel) > 0 Then
                Return
            End If

            If serviceFormObj IsNot Nothing AndAlso Not serviceFormObj.IsDisposed Then
                serviceFormObj.Activate()
            Else
                serviceFormObj = New ServiceForm()
            End If
            serviceFormObj.Show()

            ' Show does not un-minimize a form that is already open, so the window is restored
            ' explicitly through ShowWindow.
            If serviceFormObj.WindowState = FormWindowState.Minimized Then
                User32.ShowWindow(serviceFormObj.Handle, User32.ShowWindowFlags.Restore)
            End If

            serviceFormObj.Activate()
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    Public Sub OpenAboutForm()
        Try
            If aboutFormObj IsNot Nothing AndAlso Not aboutFormObj.IsDisposed Then
                aboutFormObj.Activate()
            Else
                aboutFormObj = New AboutForm()
            End If
            aboutFormObj.Show()
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Modal by default: ShowDialog blocks until the form closes. When not modal, the form is
    ''' shown, restored if minimized and activated like the other windows. A new form comes from
    ''' CustomActions instead of being constructed here.
    ''' </summary>
    Public Sub OpenSettingsForm(Optional ByVal ShowModal As Boolean = True)
        Try
            If ApplicationStarter.RestoreAndActivateWindow(ServerForm.Settings) > 0 Then
                Return
            End If

            If settingFormObj IsNot Nothing AndAlso Not settingFormObj.IsDisposed Then
                settingFormObj.Activate()
            Else
                settingFormObj = CustomActions.GetSettingsFormObject()
            End If

            If Not ShowModal Then
                settingFormObj.Show()
                If settingFormObj.WindowState = FormWindowState.Minimized Then
                    User32.ShowWindow(settingFormObj.Handle, User32.ShowWindowFlags.Restore)
                End If
                settingFormObj.Activate()
            Else
                settingFormObj.ShowDialog()
            End If
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    Public Sub OpenSplashForm()
        Try
            If splashFormObj IsNot Nothing AndAlso Not splashFormObj.IsDisposed Then
                splashFormObj.Activate()
            Else
                splashFormObj = New FormSplash()

                ' The logo is chosen by whether the assembly product name contains this text,
                ' compared in lower case.
                If splashFormObj.AssemblyProduct.ToLower().Contains("evtario") Then
                    splashFormObj.ImgLogo.Image = My.Resources.EBLogo
                Else
                    splashFormObj.ImgLogo.Image = My.Resources.SSLogo
                End If

                ' The maximum wait is 23 hours and the minimum is 1.5 seconds, since the
                ' five-argument TimeSpan reads as days, hours, minutes, seconds and milliseconds.
                splashFormObj.MaxWaitTime = New TimeSpan(23, 0, 0)
                splashFormObj.MinWaitTime = New TimeSpan(0, 0, 0, 1, 500)
            End If
            splashFormObj.Show()

            ' Pumps the message loop 50 times with 10 ms sleeps, about half a second, so the
            ' splash can paint before the caller continues with blocking work.
            For i As Integer = 1 To 50
                Application.DoEvents()
                Thread.Sleep(10)
            Next
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    Public Sub RaiseEventSettingFormClosed()
        ' The sender is a fresh Object, not the settings form, so handlers cannot use it to find
        ' the form.
        RaiseEvent SettingFormClosed(New Object, EventArgs.Empty)
    End Sub

    Public Sub StartTrayProcess()
        Try
            ' Does nothing unless the ShowInTray setting is on.
            If Not DataAccess.Settings.ShowInTray Then
                Return
            End If

            ' With a product name of X this gives the arguments -minimized "-tX". The quoted
            ' executable path followed by these arguments is stored as the AutoRun setting before
            ' the process starts.
            Dim ExeArguments As String = String.Format("{0} ""-t{1}""", "-minimized", Application.ProductName)
            Dim PriroVelPath As String = String.Format("""{0}""", Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "PriroVel.exe"))
            DataAccess.Settings.AutoRun = PriroVelPath & " " & ExeArguments

            Dim ProcessObj As New ProcessStartInfo()
            ProcessObj.UseShellExecute = True
            ProcessObj.FileName = PriroVelPath
            ProcessObj.Arguments = ExeArguments
            Process.Start(ProcessObj)
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    Public Sub OpenSchedulesForm()
        Try
            If schedulesFormObj IsNot Nothing AndAlso Not schedulesFormObj.IsDisposed Then
                schedulesFormObj.Activate()
            Else
                schedulesFormObj = New SchedulesListForm()
            End If
            schedulesFormObj.Show()

            If schedulesFormObj.WindowState = FormWindowState.Minimized Then
                User32.ShowWindow(schedulesFormObj.Handle, User32.ShowWindowFlags.Restore)
            End If
        Catch ex As Exception
            AdvMessageBoxExt.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sets 8-point regular Tahoma on the form's direct controls and their direct children only;
    ''' deeper descendants keep their fonts. A failure on one control is swallowed so the rest are
    ''' still updated.
    ''' </summary>
    Public Sub SetDefaultFonts(ByVal targetForm As Form)
        If targetForm.Controls Is Nothing Then
            Return
        End If

        For Each buttonControl As Control In targetForm.Controls
            Try
                buttonControl.Font = New Drawing.Font("Tahoma", 8.0!, Drawing.FontStyle.Regular)
                If buttonControl.Controls.Count > 0 Then
                    For Each childControls As Control In buttonControl.Controls
                        childControls.Font = New Drawing.Font("Tahoma", 8.0!, Drawing.FontStyle.Regular)
                    Next
                End If
            Catch
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Same two-level font pass as the Form overload, applied to a user control.
    ''' </summary>
    Public Sub SetDefaultFonts(ByVal targetUserControl As UserControl)
        If targetUserControl.Controls Is Nothing Then
            Return
        End If

        For Each buttonControl As Control In targetUserControl.Controls
            Try
                buttonControl.Font = New Drawing.Font("Tahoma", 8.0!, Drawing.FontStyle.Regular)
                If buttonControl.Controls.Count > 0 Then
                    For Each childControls As Control In buttonControl.Controls
                        childControls.Font = New Drawing.Font("Tahoma", 8.0!, Drawing.FontStyle.Regular)
                    Next
                End If
            Catch
            End Try
        Next
    End Sub

    Public Property ReportError() As HelperLibrary.ReportError
        Get
            Return CType(reportError_Renamed, HelperLibrary.ReportError)
        End Get
        Set(ByVal Value As HelperLibrary.ReportError)
            ' Assignment only happens while the backing field is Nothing; otherwise the setter
            ' throws NotSupportedException. The field is created with a new instance at
            ' declaration.
            If reportError_Renamed Is Nothing Then
                reportError_Renamed = Value
            Else
                Throw New NotSupportedException("ReportError cannot be initialize.")
            End If

        End Set
    End Property
    Private reportError_Renamed As Object = New HelperLibrary.ReportError()

    Public Property DataAccess() As CommonDataAccess
        Get
            Return _dataAcess
        End Get
        Set(ByVal value As CommonDataAccess)
            _dataAcess = value
        End Set
    End Property

    ''' <summary>
    ''' Order matters: the controller comes first because the pipe address and settings lookup use
    ''' its display name. The shared connection string is assigned before CustomActions builds the
    ''' data-access object, and the settings cache is cleared both before and after. Privilege flags
    ''' come from the WCF service only when it is running and not skipped; otherwise super debug is
    ''' off and super user follows ApplicationStarter.
    ''' </summary>
    Public Sub SetServiceCommonData(ByVal serviceName As String, Optional ByVal skipWCFConnectionData As Boolean = False)
        Controller = New AdvServiceController(serviceName)
        BaseUri = New Uri(String.Format("net.pipe://localhost/{0}", Controller.DisplayName))

        Dim tmpSettingObj As DACommonSettings = CustomActions.GetSettingsObject(Controller.DisplayName)
        DACommonSettings.ClearCache()
        DACommon.DataAccess.ConnectionString = tmpSettingObj.GetConnectionString()
        DataAccess = CustomActions.GetDataAcessObject(tmpSettingObj)
        DACommonSettings.ClearCache()

        ' Get superdebugdmode info from wcf service.
        If Not skipWCFConnectionData AndAlso Controller.Status = ServiceControllerStatus.Running Then
            SetWCFAndConnectionData()
        Else
            SuperDebugMode = False
            SuperUser = ApplicationStarter.SuperUser
        End If
    End Sub

    ''' <summary>
    ''' Takes the part after the first hyphen of the service name, so a name like Svc-ABC gives ABC,
    ''' and A-B-C gives B. A name without a hyphen yields the machine name.
    ''' </summary>
    Public Function GetInstanceName() As String
        Dim tmpSrvName As String = CustomActions.GetServiceName(Controller.DisplayName)
        Dim nameArr() As String = tmpSrvName.Split("-"c)

        If nameArr.Length <= 1 Then
            Return Environment.MachineName
        Else
            Return nameArr(1)
        End If
    End Function

    Public Sub SetWCFAndConnectionData()
        Try
            ' A communication failure turns super debug mode on; any other exception propagates to
            ' the caller.
            SuperDebugMode = ServiceInfo.GetSuperDebugMode()
        Catch ex As CommunicationException
            SuperDebugMode = True
        End Try

        Try
            ' OrElse skips the WCF call when ApplicationStarter already grants super user. Any
            ' failure of the call falls back to that local value.
            SuperUser = (ApplicationStarter.SuperUser OrElse ServiceInfo.GetSuperUser())
        Catch ex As Exception
            SuperUser = ApplicationStarter.SuperUser
        End Try

        CustomActions.SetServiceSpecificData()
    End Sub

    ''' <summary>
    ''' Undoes SetServiceCommonData for the controller, pipe address, shared connection string and
    ''' privilege flags. DataAccess keeps its current object.
    ''' </summary>
    Public Sub ClearServiceCommonData()
        Controller = Nothing
        BaseUri = Nothing
        DACommon.DataAccess.ConnectionString = Nothing

        ' Clear superdebugdmode info from wcf service.
        ClearWCFData()
    End Sub

    Public Sub ClearWCFData()
        SuperDebugMode = False
        SuperUser = False
        CustomActions.ClearServiceSpecificData()
    End Sub

    ''' <summary>
    ''' Opens a compiled help page through hh.exe. For help file app.chm and page a.htm the argument
    ''' is ms-its:app.chm::/a.htm, which is also written to the log first.
    ''' </summary>
    Public Sub OpenHelp(ByVal page As String, ByVal helpFile As String)
        Dim str As String = String.Format("ms-its:{0}::/{1}", helpFile, page)
        DALogReport.WriteLine("[Help]: " & str, False)
        Process.Start("hh.exe", str)
    End Sub
End Module
