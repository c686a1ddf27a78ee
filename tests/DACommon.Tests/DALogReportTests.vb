Imports System.IO

Public Class DALogReportTests

    <Fact>
    Public Sub AnExceptionIsWrittenToTheLogFile()
        ' A new file name for each run, so nothing left by an earlier run can satisfy the checks.
        Dim logFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".log")
        DALogReport.FileName = logFile

        DALogReport.WriteLine(New InvalidOperationException("disk on fire", New IOException("inner cause")))
        Trace.Flush()

        ' ReadWrite sharing lets the file be read even if the log still holds it open.
        Using reader As New StreamReader(New FileStream(logFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Dim text As String = reader.ReadToEnd()
            Assert.Contains("disk on fire", text)
            Assert.Contains("InvalidOperationException", text)
            ' The inner exception's message must be in the file as well as the outer one.
            Assert.Contains("inner cause", text)
        End Using
    End Sub
End Class
