''' <summary>
''' Parameterless callback returning an Int32, so a value can be read on demand when invoked.
''' </summary>
Public Delegate Function Int32PropertyValue() As Int32
