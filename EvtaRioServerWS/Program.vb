Imports System.ServiceProcess
Imports WSCommon

Friend NotInheritable Class Program
    Private Sub New()
    End Sub

    ' The main entry point for the process
    <STAThread()> _
    Shared Sub Main()

        Dim ServicesToRun As ServiceBase()

        ' Runs this single service. ServiceBase.Run blocks until the service stops.
        ServicesToRun = New ServiceBase() {New EvtaRioServerService()}

        ServiceBase.Run(ServicesToRun)
    End Sub

End Class
