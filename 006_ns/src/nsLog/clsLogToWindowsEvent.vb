' Writes log entries to the Windows event log, using the source argument as the event source name.
' ndWrite builds one multi-line message from the fields and maps the entry type to an
' EventLogEntryType. It then writes the entry with event ID 0 and category 0, and attaches the
' byte payload as raw data.
Namespace nsLog
Public Class clsLogToWindowsEvent
    ' così il client può specificare il livello minimo di log da scrivere
    Implements iLogWriter
    Private _logLevel As enLogEntryType
    Public Sub New(ByVal logLevel As enLogEntryType)
        _logLevel = logLevel
    End Sub
    Public Sub ndWrite(ByVal logEntryType As enLogEntryType, ByVal time As Date, ByVal hostName As String, ByVal IP As String, ByVal source As String, ByVal operation As String, ByVal msg As String, ByVal details As String, ByVal data As Byte(), ByVal durata As Decimal) Implements iLogWriter.ndWrite
        Dim msgEventLog As String = ""
        msgEventLog = "Operation: " & operation & "" & vbCrLf & time.ToString("dd/MM/yyyy HH.mm.ss") & vbCrLf & "hostName: " & hostName & vbCrLf & "IP: " & IP
        ' Any duration of 0 or more is shown, so 0 appears here although the text writer leaves it
        ' out.
        If durata > -1 Then msgEventLog &= vbCrLf & " durata: " & CStr(durata) & " secondi"
        msgEventLog &= vbCrLf & msg & vbCrLf & vbCrLf & details

        Dim ete As System.Diagnostics.EventLogEntryType
        ' Debug and information both become Information; any other value throws before anything is
        ' written.
        Select Case logEntryType
            Case enLogEntryType._1_debug, enLogEntryType._2_information
                ete = EventLogEntryType.Information
            Case enLogEntryType._3_warning
                ete = EventLogEntryType.Warning
            Case enLogEntryType._4_errore
                ete = EventLogEntryType.Error
            Case Else
                Throw New Exception("Entry type non gestito: " & logEntryType.ToString)
        End Select
        System.Diagnostics.EventLog.WriteEntry(source _
                    , msgEventLog _
                    , ete _
                    , 0 _
                    , 0 _
                    , data)
    End Sub
    Public ReadOnly Property ndLogLevel() As enLogEntryType Implements iLogWriter.ndLogLevel
        Get
            Return _logLevel
        End Get
    End Property
End Class
End Namespace
