''' <summary>
''' Lets an implementer react when a service starts, stops, or reports a new state as text.
''' </summary>
Public Interface IHandleService
    Sub ServiceStarted()
    Sub ServiceStopped()
    Sub ServiceStatusChanged(ByVal state As String)
End Interface
