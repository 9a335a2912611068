' Appends log entries as text lines to one file that stays open for the writer's lifetime. The
' constructor opens the stream once. Each ndWrite formats a line, adds a separate details line
' when there is one, and flushes.
Imports System.IO

Namespace nsLog
Public Class clsLogToTxt
    ' così il client può specificare il livello minimo di log da scrivere
    Implements iLogWriter
    Private _logLevel As enLogEntryType
    Private _fs As StreamWriter
    Public Sub New(ByVal logLevel As enLogEntryType, ByVal fileFullName As String)
        _logLevel = logLevel
        ' Append creates a missing file and writes at its end; FileShare.Read lets others read the
        ' file while it is open here.
        Dim fstream As FileStream = File.Open(fileFullName, FileMode.Append, FileAccess.Write, FileShare.Read)
        _fs = New StreamWriter(fstream)
    End Sub
    Public Sub ndWrite(ByVal logEntryType As enLogEntryType, ByVal time As Date, ByVal hostName As String, ByVal IP As String, ByVal source As String, ByVal operation As String, ByVal msg As String, ByVal details As String, ByVal data As Byte(), ByVal durata As Decimal) Implements iLogWriter.ndWrite
        Dim msgRec As String = time.ToString("dd/MM/yyyy HH.mm.ss") & " " & CStr(logEntryType) & " " & hostName & " " & IP & " - " & source & " - " & operation & " - " & msg
        ' Only positive durations appear, so both 0 and the -1 no-duration value are left out.
        If durata > 0 Then msgRec &= " - durata: " & CStr(durata) & " secondi"
        _fs.WriteLine(msgRec)
        If details <> "" Then _fs.WriteLine(details)
        ' Flushing on each entry puts the line in the file without waiting for the stream to
        ' close.
        _fs.Flush()
    End Sub
    Public ReadOnly Property ndLogLevel() As enLogEntryType Implements iLogWriter.ndLogLevel
        Get
            Return _logLevel
        End Get
    End Property
End Class
End Namespace
