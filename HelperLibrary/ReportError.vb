Imports System.Text
Imports System.Windows.Forms

''' <summary>A report of the program, the machine and the last error, put on the clipboard for support.</summary>
Public Class ReportError
    Public Property [Error] As Exception
    Public Property MainInfo As String

    Public Function GetReport() As String
        Dim report As New StringBuilder
        ' MainInfo leads the report only when it has text.
        If Not String.IsNullOrEmpty(MainInfo) Then report.AppendLine(MainInfo)
        report.AppendLine("Program: " & Application.ProductName & " " & Application.ProductVersion)
        report.AppendLine("Machine: " & Environment.MachineName)
        report.AppendLine("Operating system: " & Environment.OSVersion.ToString())
        report.AppendLine("Runtime: " & Environment.Version.ToString())
        report.AppendLine("Date: " & Date.Now.ToString())
        ' The error follows after a blank line, formatted by AdvMessageBox.PrintExceptionRec.
        If [Error] IsNot Nothing Then report.AppendLine().AppendLine(AdvMessageBox.PrintExceptionRec([Error]))
        Return report.ToString()
    End Function

    Public Sub CopyToClipboard()
        ' Clipboard access needs an STA thread; the report always holds the Program line, so the
        ' text is never empty.
        Clipboard.SetText(GetReport())
    End Sub
End Class
