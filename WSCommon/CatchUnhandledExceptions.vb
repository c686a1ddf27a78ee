Imports System.ServiceProcess
Imports DACommon

''' <summary>
''' Names the service's log file and writes every exception that nothing caught to it, and marks the service
''' as crashed in its settings when the runtime is terminating.
''' </summary>
Public Class CatchUnhandledExceptions
    Private Shared service As WindowsServiceCommon

    Public Shared Sub StartCatch(ByVal service As ServiceBase)
        CatchUnhandledExceptions.service = TryCast(service, WindowsServiceCommon)
        ' The first step of a start: from here on the service writes to its own log file.
        If CatchUnhandledExceptions.service IsNot Nothing Then DALogReport.FileName = CatchUnhandledExceptions.service.LogFilePath
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf OnUnhandledException
    End Sub

    Public Shared Sub StopCatch()
        RemoveHandler AppDomain.CurrentDomain.UnhandledException, AddressOf OnUnhandledException
        service = Nothing
    End Sub

    Private Shared Sub OnUnhandledException(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
        Dim ex As Exception = TryCast(e.ExceptionObject, Exception)
        DALogReport.WriteLine("[Unhandled Exception]: " & If(ex Is Nothing, Convert.ToString(e.ExceptionObject), DALogReport.PrintExceptionRec(ex)))
        If service IsNot Nothing AndAlso service.DataAccess IsNot Nothing Then
            If ex IsNot Nothing Then service.DataAccess.ReportAnomaly(ex)
            If e.IsTerminating Then service.DataAccess.Settings.IsServiceCrashed = True
        End If
    End Sub
End Class
