Imports HelperLibrary.ScheduleEngine

''' <summary>The service's schedule engine, and the refresh that reloads what it runs.</summary>
Public Class ScheduledTasks
    Private ReadOnly owner As WindowsServiceCommon

    Public ReadOnly Engine As New Engine

    ''' <summary>Raised after Refresh; the service reloads its schedules and actions.</summary>
    Public Event Refreshed As EventHandler

    Public Sub New(ByVal owner As WindowsServiceCommon)
        Me.owner = owner
    End Sub

    Public Sub Refresh()
        RaiseEvent Refreshed(Me, EventArgs.Empty)
    End Sub
End Class
