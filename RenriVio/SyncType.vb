''' <summary>
''' Two sync modes by declaration order: Manual has value 0 and Auto has value 1.
''' </summary>
Public Enum SyncType
    Manual
    Auto
End Enum
