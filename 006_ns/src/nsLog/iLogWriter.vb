Namespace nsLog
    ''' <summary>
    ''' Entry types, from the least to the most severe: a writer receives the entries at or above its level.
    ''' Verbose, Information and Metrics are the server's names for the same levels.
    ''' </summary>
    Public Enum enLogEntryType As Short
        _1_debug = 1
        _2_information = 2
        _3_warning = 3
        _4_errore = 4
        Verbose = _1_debug
        Information = _2_information
        Metrics = _2_information
    End Enum

    Public Interface iLogWriter
        ReadOnly Property ndLogLevel() As enLogEntryType
        Sub ndWrite(logEntryType As enLogEntryType, time As Date, hostName As String, IP As String, source As String, operation As String, msg As String, details As String, data As Byte(), durata As Decimal)
    End Interface
End Namespace
