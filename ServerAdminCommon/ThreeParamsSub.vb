''' <summary>
''' Callback with three untyped arguments and no result; the receiver must cast each argument.
''' </summary>
Public Delegate Sub ThreeParamsSub(ByVal obj1 As Object, ByVal obj2 As Object, ByVal obj3 As Object)
