Imports System.Threading

Namespace ScheduleEngine

    ''' <summary>Work that a schedule starts.</summary>
    Public Interface IScheduleAction
        Property ActionID As Integer
        Property ActionName As String
        Property Enabled As Boolean
        Property IsBuiltIn As Boolean
        Property ScheduleID As Integer?
        Property LastRuntimeStamp As DateTime?
        Property [Error] As Exception
        ReadOnly Property TypeStr As String
        Sub InvokeAction()
    End Interface

    ''' <summary>
    ''' An action whose work is the ActionWork delegate. InvokeAction records the run time and runs
    ''' the work through InternalInvokeAction, on a thread of the action's ApartmentState; the
    ''' caller waits for it, and an exception of the work ends in Error. Actions are ordered and
    ''' compared by ActionID and ScheduleID.
    ''' </summary>
    Public MustInherit Class ScheduleAction
        Implements IScheduleAction, IComparable

        Public Property ActionWork As ThreadStart
        Public Property ApartmentState As ApartmentState = ApartmentState.MTA
        Public Overridable Property ActionID As Integer Implements IScheduleAction.ActionID
        Public Overridable Property ActionName As String Implements IScheduleAction.ActionName
        Public Property Enabled As Boolean Implements IScheduleAction.Enabled
        Public Property IsBuiltIn As Boolean Implements IScheduleAction.IsBuiltIn
        Public Property ScheduleID As Integer? Implements IScheduleAction.ScheduleID
        Public Property LastRuntimeStamp As DateTime? Implements IScheduleAction.LastRuntimeStamp
        Public Property [Error] As Exception Implements IScheduleAction.Error
        Public MustOverride ReadOnly Property TypeStr As String Implements IScheduleAction.TypeStr

        Public Sub InvokeAction() Implements IScheduleAction.InvokeAction
            [Error] = Nothing
            LastRuntimeStamp = Date.Now
            Try
                InternalInvokeAction()
            Catch ex As Exception
                [Error] = ex
            End Try
        End Sub

        ''' <summary>Runs ActionWork on its own thread and waits; an exception of the work is thrown here.</summary>
        Protected Overridable Sub InternalInvokeAction()
            If ActionWork Is Nothing Then Exit Sub
            Dim failure As Runtime.ExceptionServices.ExceptionDispatchInfo = Nothing
            Dim worker As New Thread(
                Sub()
                    Try
                        ActionWork.Invoke()
                    Catch ex As Exception
                        failure = Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex)
                    End Try
                End Sub)
            worker.SetApartmentState(ApartmentState)
            worker.IsBackground = True
            worker.Start()
            worker.Join()
            If failure IsNot Nothing Then failure.Throw()
        End Sub

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim other As ScheduleAction = TryCast(obj, ScheduleAction)
            Return other IsNot Nothing AndAlso other.GetType() Is [GetType]() AndAlso other.ActionID = ActionID AndAlso Nullable.Equals(other.ScheduleID, ScheduleID)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return ActionID
        End Function

        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            Dim other As ScheduleAction = DirectCast(obj, ScheduleAction)
            Dim result As Integer = ActionID.CompareTo(other.ActionID)
            If result = 0 Then result = ScheduleID.GetValueOrDefault(-1).CompareTo(other.ScheduleID.GetValueOrDefault(-1))
            Return result
        End Function
    End Class

End Namespace
