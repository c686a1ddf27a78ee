' Keeps the scheduler's Exchange sync action in step with settings. LoadAutoSync removes every
' EXScheduleAction when Exchange sync is off. Otherwise it replaces them with one action tied to a
' schedule id that is looked up once and cached. RefreshAutoSync clears the settings cache first,
' so a changed setting is seen. Errors are logged and reported, not thrown.
Imports HelperLibrary
Imports DACommon
Imports RenriVio

''' <summary>
''' Provides the methods to sync with Exchange Web Services.
''' </summary>
Public Class ExchangeSync
    Private _ServiceData As EvtaRioServerWS.EvtaRioServerService
    ''' <summary>
    ''' -1 means the id has not been looked up yet; it stays -1 when GetScheduleAction returns
    ''' Nothing, so the lookup is retried on the next call.
    ''' </summary>
    Private scheduleSys As Integer = -1

    Public Sub New(ByVal ServiceData As EvtaRioServerWS.EvtaRioServerService)
        Me._ServiceData = ServiceData
    End Sub

    Public Sub LoadAutoSync()
        Try
            Dim EachAction As New ArrayListSlim(Of ScheduleEngine.IScheduleAction)

            If Not Me._ServiceData.EBDataAccess.EvtaRioSettings.EXEnabled Then
                Me._ServiceData.ScheduledTasks.Engine.RemoveActions(Of EXScheduleAction)()
                Exit Sub
            End If

            If Me.scheduleSys = -1 Then
                Dim whereFields As New ArrayList(Of Item)
                whereFields.Add(New Item("ScheduleActionTypeSys", 5))
                Dim ds As DataSet = Me._ServiceData.DataAccess.GetScheduleAction(whereFields, True)
                If ds IsNot Nothing Then
                    ' This takes the first row of the first table; an empty result throws and is
                    ' caught below.
                    Me.scheduleSys = Convert.ToInt32(ds.Tables(0).Rows(0).Item("ScheduleSys"))
                End If
            End If

            Dim Action As New EXScheduleAction(Me._ServiceData.DataAccess)
            Action.ScheduleID = Me.scheduleSys
            EachAction.Add(Action)
            Me._ServiceData.ScheduledTasks.Engine.UpdateActions(Of EXScheduleAction)(EachAction)
        Catch ex As Exception
            DALogReport.WriteLine(ex)
            Me._ServiceData.DataAccess.ReportAnomaly(ex, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the Exchange schedule.
    ''' </summary>
    Public Sub RefreshAutoSync()
        DACommon.DACommonSettings.ClearCache()
        LoadAutoSync()
    End Sub
End Class
