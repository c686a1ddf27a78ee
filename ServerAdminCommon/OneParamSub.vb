''' <summary>
''' Callback with one untyped argument and no result, so the receiver must cast the argument itself.
''' </summary>
Public Delegate Sub OneParamSub(ByVal obj As Object)
