Imports System.ServiceModel

''' <summary>The registered callback channels of a duplex service, one for each session; a channel that fails is dropped.</summary>
Public Class Callbacks(Of T As Class)
    ''' <summary>
    ''' Keyed by WCF session id, so a second Register from the same session replaces its channel
    ''' instead of adding one.
    ''' </summary>
    Private ReadOnly channels As New Dictionary(Of String, T)

    Private Shared ReadOnly Property Session As String
        Get
            ' A sessionless channel has a null SessionId, and all such callers then share the
            ' empty-string key.
            Return If(OperationContext.Current.SessionId, String.Empty)
        End Get
    End Property

    Public Sub Register()
        Dim channel As T = OperationContext.Current.GetCallbackChannel(Of T)()
        SyncLock channels
            channels(Session) = channel
        End SyncLock
    End Sub

    Public Sub Unregister()
        SyncLock channels
            channels.Remove(Session)
        End SyncLock
    End Sub

    Public Function IsRegistered() As Boolean
        SyncLock channels
            Return channels.ContainsKey(Session)
        End SyncLock
    End Function

    ''' <summary>
    ''' Copies the entries under the lock and calls them outside it, so a slow client does not hold
    ''' the lock and a failed channel can be removed during the loop.
    ''' </summary>
    Public Sub Notify(ByVal send As Action(Of T))
        Dim current As KeyValuePair(Of String, T)()
        SyncLock channels
            current = channels.ToArray()
        End SyncLock
        For Each entry As KeyValuePair(Of String, T) In current
            Try
                send(entry.Value)
            Catch ex As Exception When TypeOf ex Is CommunicationException OrElse TypeOf ex Is TimeoutException OrElse TypeOf ex Is ObjectDisposedException
                SyncLock channels
                    channels.Remove(entry.Key)
                End SyncLock
            End Try
        Next
    End Sub
End Class
