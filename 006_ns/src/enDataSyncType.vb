''' <summary>
''' tipi di sincronizzazione possibili tra client e server
''' </summary>
Public Enum enDataSyncType
    ''' <summary>
    ''' elemento cancellato
    ''' </summary>
    deleted = 1

    ''' <summary>
    ''' elemento creato
    ''' </summary>
    created = 2

    ''' <summary>
    ''' modificato
    ''' </summary>
    modified = 3
End Enum
