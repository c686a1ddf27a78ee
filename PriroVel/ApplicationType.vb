''' <summary>
''' Defines the various application which can running with PriroVel
''' </summary>
Public Enum ApplicationType
    ''' <summary>
    ''' Values follow declaration order (0, 1); reordering changes them.
    ''' </summary>
    EvtaRioServer
    SytariaServer
End Enum
