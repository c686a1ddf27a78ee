Imports System.ServiceModel
Imports System.Threading
Imports DACommon
Imports HelperLibrary.ScheduleEngine

''' <summary>The service's schedule engine, the refresh that reloads what it runs, and the admin's view of its SQL tasks.</summary>
<ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single, ConcurrencyMode:=ConcurrencyMode.Multiple)>
Public Class ScheduledTasks
    Implements IScheduledTasks

    Private ReadOnly owner As WindowsServiceCommon
    Private ReadOnly listeners As New Callbacks(Of IScheduledTasksCallback)

    ''' <summary>
    ''' WindowsServiceCommon takes this same instance, loads its schedules and actions, and handles
    ''' its ActionInvoked event.
    ''' </summary>
    Public ReadOnly Engine As New Engine

    ''' <summary>Raised by Refresh; the service reloads its schedules and actions.</summary>
    Public Event Refreshed As EventHandler

    Public Sub New(ByVal owner As WindowsServiceCommon)
        Me.owner = owner
    End Sub

    Public Sub RegisterCallback() Implements IRegisterCallback.RegisterCallback
        listeners.Register()
    End Sub

    Public Sub UnregisterCallback() Implements IRegisterCallback.UnregisterCallback
        listeners.Unregister()
    End Sub

    Public Function IsRegistered() As Boolean Implements IRegisterCallback.IsRegistered
        Return listeners.IsRegistered()
    End Function

    Public Sub Refresh() Implements IScheduledTasks.Refresh
        ' Raised on the thread of the WCF call; WindowsServiceCommon handles it by clearing the
        ' settings cache and reloading schedules and actions.
        RaiseEvent Refreshed(Me, EventArgs.Empty)
    End Sub

    ''' <summary>Runs the action now, on a thread of its own, and answers through RunScheduleActionResult.</summary>
    Public Sub RunScheduleAction(ByVal actionSys As Integer, ByVal scheduleSys As Integer, ByVal actionName As String) Implements IScheduledTasks.RunScheduleAction
        ' Takes the first loaded action that matches; for example, actionSys 5 with scheduleSys 3
        ' needs ActionID 5 and ScheduleID 3, and an action with no schedule only matches a
        ' scheduleSys of zero or less, because its ScheduleID defaults to 0.
        Dim action As IScheduleAction = Engine.GetActions().FirstOrDefault(Function(a) a.ActionID = actionSys AndAlso (scheduleSys <= 0 OrElse a.ScheduleID.GetValueOrDefault() = scheduleSys))
        If action Is Nothing Then
            listeners.Notify(Sub(c) c.RunScheduleActionResult(actionSys, String.Format("The task '{0}' is not loaded in the service.", actionName), True))
            Exit Sub
        End If
        ' Run on the thread pool so the one-way call returns before the action finishes.
        ThreadPool.QueueUserWorkItem(
            Sub()
                Engine.RunAction(action)
                ' Success is judged by the action's Error after the run, not by an exception from
                ' RunAction.
                Dim failed As Boolean = action.Error IsNot Nothing
                Dim message As String = If(failed, action.Error.Message, String.Format("The task '{0}' ran successfully.", actionName))
                listeners.Notify(Sub(c) c.RunScheduleActionResult(actionSys, message, failed))
            End Sub)
    End Sub

    ''' <summary>Answers through GetSQLScheduleActionResult with every SQL task, its schedule, last and next run.</summary>
    Public Sub GetSQLScheduleAction() Implements IScheduledTasks.GetSQLScheduleAction
        Dim tasks As ScheduleActionInfo() = GetSQLScheduleActionInfo()
        ' Built once before Notify, so every listener gets the same array.
        listeners.Notify(Sub(c) c.GetSQLScheduleActionResult(tasks))
    End Sub

    Public Function GetSQLScheduleActionInfo() As ScheduleActionInfo()
        ' OfType keeps only SQLScheduleAction entries, so the dispatch queue's check actions are
        ' left out.
        Return Engine.GetActions().OfType(Of SQLScheduleAction)().Select(
            Function(task)
                ' When this returns Nothing, ScheduleName and Description stay Nothing and
                ' ScheduleType becomes Recurrent.
                Dim schedule As ScheduleBase = Engine.GetSchedule(task.ScheduleID)
                Return New ScheduleActionInfo With {
                    .ActionSys = task.ActionID, .ActionName = task.ActionName, .Enabled = task.Enabled, .IsBuiltIn = task.IsBuiltIn,
                    .ScheduleSys = task.ScheduleID, .LastRuntimeStamp = task.LastRuntimeStamp, .NextRuntime = Engine.GetNextRuntime(task),
                    .ScheduleName = If(schedule Is Nothing, Nothing, schedule.ScheduleName), .Description = If(schedule Is Nothing, Nothing, schedule.Description),
                    .ScheduleType = If(TypeOf schedule Is ScheduleOnStartup, ScheduleType.OnStartup, If(TypeOf schedule Is ScheduleRunOnce, ScheduleType.RunOnce, ScheduleType.Recurrent))}
            End Function).ToArray()
    End Function
End Class
