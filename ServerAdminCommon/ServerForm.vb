''' <summary>
''' Six form identifiers, Main through ActiveLog, taking the default values 0 to 5 in declaration
''' order.
''' </summary>
Public Enum ServerForm
    Main
    About
    SelectService
    ServiceControlPanel
    Settings
    ActiveLog
End Enum
