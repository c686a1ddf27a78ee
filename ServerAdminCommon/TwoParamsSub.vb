''' <summary>
''' Callback with two untyped arguments and no result; the receiver must cast each argument.
''' </summary>
Public Delegate Sub TwoParamsSub(ByVal obj1 As Object, ByVal obj2 As Object)
