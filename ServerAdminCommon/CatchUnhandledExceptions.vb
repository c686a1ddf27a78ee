Imports System.Threading
Imports DACommon

''' <summary>Writes every exception that nothing caught, on a window's thread or any other, to the log file and shows it.</summary>
Public Class CatchUnhandledExceptions

    Public Shared Sub StartCatch()
        Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException)
        AddHandler Application.ThreadException, AddressOf OnThreadException
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf OnUnhandledException
    End Sub

    Private Shared Sub OnThreadException(ByVal sender As Object, ByVal e As ThreadExceptionEventArgs)
        AdvMessageBoxExt.Show(e.Exception, Application.ProductName, True)
    End Sub

    Private Shared Sub OnUnhandledException(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
        DALogReport.WriteLine("[Unhandled Exception]: " & Convert.ToString(e.ExceptionObject))
    End Sub
End Class
