''' <summary>
''' Log categories; the values are the LogHeaderTypeSys ids of the database. A name that logs
''' under a category shares its value.
''' </summary>
Public Enum LogHeaderType
    Chat = 1
    DatabaseLog = 1
    Schedule = 2
    WindowsService = 2
    DATABASE_CONNECTIVITY = 2
    InspectionEngineServer = 2
    EDISite = 3
    Security = 4
    ADSynchronization = 5
    ActiveDirectoryUpdate = 5
    BulkSync = 5
    User = 5
    Print = 6
    Email = 7
    TAPI = 8
    TAPIEventLog = 8
    ScheduledImport = 9
    RealTimeImport = 10
    EXSynchronization = 11
    Exchange = 11
End Enum

''' <summary>Outcome of a log header or line; the values are the LogStatusTypeSys ids.</summary>
Public Enum LogStatusType
    OK = 1
    Successfull = 1
    Succeed = 1
    Complete = 1
    Completed = 1
    Warning = 2
    Failure = 3
    Failed = 3
    FatalError = 3
    Pending = 4
    NotProcessed = 4
    Canceled = 5
End Enum

''' <summary>What a log line records; the values are the LogLineTypeSys ids (1 shows no type text).</summary>
Public Enum LogLineType
    None = 1
    NotProcessed = 2
    Added = 3
    AddedByAD = 4
    Disabled = 5
    Skipped = 6
    Match = 7
    Modified = 8
    SetAsDeleted = 9
    EXUser = 10
    Report = 11
    Warning = 12
    UserLoggedIn = 13
    UserLoggedOff = 14
    ProgramError = 15
    EnterProgram = 16
    ExitProgram = 17
    WindowsService = 18
End Enum

''' <summary>The program a dispatch job belongs to (the ApplicationFlag of the queue).</summary>
Public Enum ApplicationType
    Server = 1
End Enum

''' <summary>States of a dispatch job; the values are the dispatch status ids of the database.</summary>
Public Enum AvailableStatusTypes
    NotProcessed = 1
    Assigned = 2
    Printing = 3
    EMailing = 4
    EDIing = 5
    Completed = 6
    CancelledSys = 7
    [Error] = 8
End Enum
