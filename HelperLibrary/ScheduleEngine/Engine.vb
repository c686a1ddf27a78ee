Imports System.Threading

Namespace ScheduleEngine

    ''' <summary>
    ''' Runs actions by their schedules. Each action whose ScheduleID names a loaded schedule runs
    ''' when that schedule falls due (checked every CheckInterval), on a pool thread, never twice at
    ''' once; actions on a start-up schedule run once when the engine starts. ActionInvoked reports
    ''' each finished run with its start and end time.
    ''' </summary>
    Public Class Engine
        ''' <summary>
        ''' Schedules keyed by ScheduleID; a later schedule with the same ID replaces an earlier
        ''' one.
        ''' </summary>
        Private ReadOnly schedules As New Dictionary(Of Integer, ScheduleBase)
        Private ReadOnly actions As New List(Of IScheduleAction)
        ''' <summary>
        ''' Next due time for each action; Nothing means no run ahead, because the schedule is
        ''' missing, gives no time, or the action is disabled.
        ''' </summary>
        Private ReadOnly nextRuns As New Dictionary(Of IScheduleAction, DateTime?)
        ''' <summary>
        ''' Actions queued or running, so Check does not start a second run of one still in
        ''' progress.
        ''' </summary>
        Private ReadOnly running As New HashSet(Of IScheduleAction)
        ''' <summary>
        ''' Guards the collections and the timer; SyncLock is re-entrant on the same thread, so
        ''' GetSchedule can be called from inside other locked methods.
        ''' </summary>
        Private ReadOnly sync As New Object
        Private timer As Timer

        ''' <summary>
        ''' Read only by Start, so a change takes effect at the next Start after a Stop.
        ''' </summary>
        Public Property CheckInterval As TimeSpan = TimeSpan.FromSeconds(1)

        Public Event ActionInvoked(ByVal sender As Object, ByVal e As EventArgs(Of IScheduleAction, ScheduleHistoryItem))

        Public ReadOnly Property IsRunning As Boolean
            Get
                Return timer IsNot Nothing
            End Get
        End Property

        Public Function GetActions() As IScheduleAction()
            SyncLock sync
                Return actions.ToArray()
            End SyncLock
        End Function

        Public Function GetSchedule(ByVal scheduleID As Integer?) As ScheduleBase
            SyncLock sync
                Dim found As ScheduleBase = Nothing
                If scheduleID.HasValue Then schedules.TryGetValue(scheduleID.Value, found)
                Return found
            End SyncLock
        End Function

        ''' <summary>When the action runs next, or Nothing when it has no run ahead.</summary>
        Public Function GetNextRuntime(ByVal action As IScheduleAction) As DateTime?
            SyncLock sync
                Dim found As DateTime? = Nothing
                nextRuns.TryGetValue(action, found)
                Return found
            End SyncLock
        End Function

        ''' <summary>Replaces every schedule.</summary>
        Public Sub UpdateSchedules(ByVal newSchedules As IEnumerable(Of ScheduleBase))
            SyncLock sync
                schedules.Clear()
                For Each schedule As ScheduleBase In newSchedules
                    schedules(schedule.ScheduleID) = schedule
                Next
                For Each action As IScheduleAction In actions
                    ' The next run of every action is recomputed from now, so a run already due
                    ' under the old schedules is dropped, and an action whose schedule is gone
                    ' gets Nothing.
                    nextRuns(action) = NextAfter(action, Date.Now)
                Next
            End SyncLock
        End Sub

        ''' <summary>Replaces the actions of type T with the given ones.</summary>
        Public Sub UpdateActions(Of T As IScheduleAction)(ByVal newActions As ArrayListSlim(Of IScheduleAction))
            SyncLock sync
                ' Only actions of type T are removed; the new ones are added whatever their type,
                ' each with a due time counted from now.
                RemoveActions(Of T)()
                For Each action As IScheduleAction In newActions
                    actions.Add(action)
                    nextRuns(action) = NextAfter(action, Date.Now)
                Next
            End SyncLock
        End Sub

        Public Sub RemoveActions(Of T As IScheduleAction)()
            SyncLock sync
                ' A snapshot, because removing from the list while enumerating it would throw.
                For Each action As IScheduleAction In actions.OfType(Of T)().Cast(Of IScheduleAction)().ToArray()
                    actions.Remove(action)
                    nextRuns.Remove(action)
                Next
            End SyncLock
        End Sub

        Private Function NextAfter(ByVal action As IScheduleAction, ByVal after As DateTime) As DateTime?
            Dim schedule As ScheduleBase = GetSchedule(action.ScheduleID)
            ' A disabled action, or one naming no loaded schedule, gets no run.
            If schedule Is Nothing OrElse Not action.Enabled Then Return Nothing
            Return schedule.GetNextRuntime(after)
        End Function

        Public Sub Start()
            SyncLock sync
                ' A second Start while running does nothing, so start-up actions run once per
                ' Start.
                If timer IsNot Nothing Then Exit Sub
                For Each action As IScheduleAction In actions
                    If action.Enabled AndAlso TypeOf GetSchedule(action.ScheduleID) Is ScheduleOnStartup Then RunInBackground(action)
                Next
                ' The first check comes one CheckInterval after Start, then one every
                ' CheckInterval, on a pool thread.
                timer = New Timer(AddressOf Check, Nothing, CheckInterval, CheckInterval)
            End SyncLock
        End Sub

        Public Sub [Stop]()
            SyncLock sync
                ' Runs already under way go on; Stop does not wait for them.
                If timer IsNot Nothing Then timer.Dispose()
                timer = Nothing
            End SyncLock
        End Sub

        Private Sub Check(ByVal state As Object)
            SyncLock sync
                ' One time is used for the whole pass, so every action is judged against the same
                ' instant.
                Dim now As DateTime = Date.Now
                For Each action As IScheduleAction In actions
                    Dim due As DateTime? = Nothing
                    ' A past due time is kept while the action still runs, so it starts at the
                    ' first check after the run ends: with a one-second interval, a run due at
                    ' second 0 that is busy until second 2.3 starts again near second 3.
                    If nextRuns.TryGetValue(action, due) AndAlso due.HasValue AndAlso due.Value <= now AndAlso Not running.Contains(action) Then
                        ' The next due time is taken from now before queuing, so times missed
                        ' while stopped or busy collapse into a single run.
                        nextRuns(action) = NextAfter(action, now)
                        RunInBackground(action)
                    End If
                Next
            End SyncLock
        End Sub

        Private Sub RunInBackground(ByVal action As IScheduleAction)
            ' Marked running before queuing, so a check that comes before the pool thread starts
            ' does not queue it again.
            running.Add(action)
            ThreadPool.QueueUserWorkItem(Sub() RunAction(action))
        End Sub

        ''' <summary>Runs the action now, on this thread, and reports the run.</summary>
        Public Sub RunAction(ByVal action As IScheduleAction)
            Dim started As DateTime = Date.Now
            Try
                action.InvokeAction()
            Finally
                SyncLock sync
                    ' Done in Finally, so a failing action is cleared from running and can be
                    ' scheduled again, and the event is still raised with its times.
                    running.Remove(action)
                End SyncLock
                ' Raised outside the lock on the thread that ran the action, a pool thread when
                ' the engine queued it, so handlers that touch controls must marshal to the UI
                ' thread.
                RaiseEvent ActionInvoked(Me, New EventArgs(Of IScheduleAction, ScheduleHistoryItem)(action, New ScheduleHistoryItem(started, Date.Now)))
            End Try
        End Sub
    End Class

End Namespace
