''' <summary>
''' Handler that receives a changed value's previous and new contents as untyped objects, old first.
''' </summary>
Public Delegate Sub ValueChangedHandler(ByVal OldVal As Object, ByVal NewVal As Object)
