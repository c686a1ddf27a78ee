''' <summary>
''' Event handler signature that receives the sender and a SyncUserEventArgs instance.
''' </summary>
Public Delegate Sub UserEventHandler(sender As Object, e As SyncUserEventArgs)
