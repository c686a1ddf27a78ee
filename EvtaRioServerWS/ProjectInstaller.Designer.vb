<Global.System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1726")> _
Partial Class ProjectInstaller
    Inherits System.Configuration.Install.Installer

    'Installer overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.  Do not modify it
    ' using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ServiceProcessInstallerEvtaRioServer = New System.ServiceProcess.ServiceProcessInstaller()
        Me.ServiceInstallerEvtaRioServer = New System.ServiceProcess.ServiceInstaller()
        '
        'ServiceProcessInstallerEvtaRioServer
        '
        Me.ServiceProcessInstallerEvtaRioServer.Account = System.ServiceProcess.ServiceAccount.LocalSystem
        Me.ServiceProcessInstallerEvtaRioServer.Password = Nothing
        Me.ServiceProcessInstallerEvtaRioServer.Username = Nothing
        '
        'ServiceInstallerEvtaRioServer
        '
        Me.ServiceInstallerEvtaRioServer.Description = "Sends e-mail through SMTP, manages chat, handles server-side TAPI, performs AD Sy" & _
            "nc, performs database backups, and handles maintenance jobs"
        Me.ServiceInstallerEvtaRioServer.DisplayName = "EvtaRio Server Service"
        Me.ServiceInstallerEvtaRioServer.ServiceName = "EvtaRioServerNewService"
        Me.ServiceInstallerEvtaRioServer.StartType = System.ServiceProcess.ServiceStartMode.Automatic
        '
        'ProjectInstaller
        '
        Me.Installers.AddRange(New System.Configuration.Install.Installer() {Me.ServiceProcessInstallerEvtaRioServer, Me.ServiceInstallerEvtaRioServer})

    End Sub

    Friend WithEvents ServiceProcessInstallerEvtaRioServer As System.ServiceProcess.ServiceProcessInstaller
    Friend WithEvents ServiceInstallerEvtaRioServer As System.ServiceProcess.ServiceInstaller
End Class
