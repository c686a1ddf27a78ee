Imports DACommon

Partial Public Class ActiveDirectorySync

    ''' <summary>
    ''' Starts, on a thread of its own, the manual sync that InitManualSync prepared; its progress
    ''' and result reach the registered client through the forwarders.
    ''' </summary>
    Public Sub StartManualSync() Implements IActiveDirecotrySync.StartManualSync
        Try
            If IsRunning Then
                _ManualSync_StatusInfoChanged(Me, New HelperLibrary.EventArgs(Of String)("Manual Sync. is still running. Only one manual sync is permitted."))
                Exit Sub
            End If
            Dim worker As New Threading.Thread(AddressOf _ManualSync.StartSync)
            worker.IsBackground = True
            worker.Start()
        Catch ex As Exception
            DALogReport.WriteLine(ex)
            ServiceData.DataAccess.ReportAnomaly(ex)
        End Try
    End Sub

End Class
