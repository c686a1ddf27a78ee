Imports DACommon

''' <summary>The EvtaRio Server admin program: the tray starts it with the window to open and the service.</summary>
Public Class Program

    <STAThread()>
    Public Shared Sub Main(ByVal args As String())
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        CatchUnhandledExceptions.StartCatch()
        ApplicationStarter.ParseCommandLine(args)
        DACommonSettings.LocalRoot = GlobalLibrary.Global.LocalEvtaRioServerRootKey
        CommonData.CustomActions = New EvtaRioCustomActions()
        CommonData.ServiceSelectorForm = New SelectServiceForm()
        Application.Run(CommonData.ServiceSelectorForm)
    End Sub
End Class
