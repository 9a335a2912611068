' Base logger that fans each entry out to a list of iLogWriter objects, filtering by each writer's
' level unless told to write to all. A writer that throws is reported as an error entry to the
' writers, but failures during that report are swallowed so the reporting cannot recurse
' endlessly. It also tracks operations started per thread so derived loggers can compute durations
' between a start and its end.
Namespace nsLog
Public MustInherit Class clsLogManagerBase
    ''' <summary>
    ''' Writers are added at construction or with ndAddLogWriter; nothing removes them.
    ''' </summary>
    Private _lstLogWriter As New List(Of iLogWriter)

    Public Sub New(ParamArray logWriter() As iLogWriter)
        _lstLogWriter.AddRange(logWriter)
    End Sub

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Sub ndAddLogWriter(logWriter As iLogWriter)
        _lstLogWriter.Add(logWriter)
    End Sub

    ''' <summary>
    ''' Public entry into _write with error reporting enabled; durata is -1 on entries that carry no
    ''' duration.
    ''' </summary>
    Protected Sub ndWrite(flgWriteInAllLogWriter As Boolean, logEntryType As enLogEntryType, time As Date, hostName As String, IP As String, source As String, operation As String, msg As String, details As String, data As Byte(), durata As Decimal)
        _write(False, flgWriteInAllLogWriter, logEntryType, time, hostName, IP, source, operation, msg, details, data, durata)
    End Sub

    Private Sub _write(flgIgnoreError As Boolean, flgWriteInAllLogWriter As Boolean, logEntryType As enLogEntryType, time As Date, hostName As String, IP As String, source As String, operation As String, msg As String, details As String, data As Byte(), durata As Decimal)
        For Each logWriter As iLogWriter In _lstLogWriter
            ' An entry reaches a writer when its type is at or above the writer's ndLogLevel, or
            ' unconditionally when flgWriteInAllLogWriter is set.
            If flgWriteInAllLogWriter OrElse logWriter.ndLogLevel <= logEntryType Then
                Try
                    ' Locking each writer object serializes calls into it from concurrent threads.
                    SyncLock logWriter
                        logWriter.ndWrite(logEntryType, time, hostName, IP, source, operation, msg, details, data, durata)
                    End SyncLock
                Catch ex As Exception
                    If Not flgIgnoreError Then
                        ' The failure report is written with flgIgnoreError True, so a writer
                        ' failing again here is skipped; the report also goes back through the
                        ' level filter, including to the writer that failed.
                        _write(True, False, enLogEntryType._4_errore, time, hostName, IP, source, "logWriter.ndWrite", "Errore nella chiamata ndWrite per l'oggetto " + logWriter.GetType.FullName, ex.ToString, Nothing, -1)
                    End If
                End Try
            End If
        Next
    End Sub

#Region "Gestione Operation"
    ''' <summary>
    ''' One tracked operation; start and end seconds come from ndSystem.ndCurrentSecond, and
    ''' ndEndSecond stays 0 until the operation ends.
    ''' </summary>
    Protected Class clsOperation
        Public ReadOnly ndThreadId As Integer
        Public ReadOnly ndOperation As String
        Public ReadOnly ndStartTime As Date
        Public ndStartSecond As Decimal
        Public ndEndSecond As Decimal

        Public Sub New(threadId As Integer, operation As String, startTime As Date)
            ndThreadId = threadId
            ndOperation = operation
            ndStartTime = startTime
        End Sub
    End Class

    ''' <summary>
    ''' Operations are identified by thread id plus operation name, found by linear search.
    ''' </summary>
    Private Class clsListOperation
        Private _lstOperation As New List(Of clsOperation)

        Public Function ndFind(threadId As Integer, operation As String) As clsOperation
            Dim o As clsOperation = _ndFind(threadId, operation)
            If Not IsNothing(o) Then
                Return o
            Else
                ' A missing start makes ndFind throw instead of returning Nothing.
                Throw New Exception
            End If
        End Function

        Private Function _ndFind(threadId As Integer, operation As String) As clsOperation
            For Each o As clsOperation In _lstOperation
                If o.ndThreadId = threadId AndAlso o.ndOperation = operation Then
                    Return o
                End If
            Next

            Return Nothing
        End Function

        Public Function ndAdd(threadId As Integer, operation As String, startTime As Date) As clsOperation
            Dim o As clsOperation = _ndFind(threadId, operation)
            If Not IsNothing(o) Then
                ' Starting an operation already open on the same thread replaces it, so timing
                ' restarts from the new start.
                _lstOperation.Remove(o)
            End If

            o = New clsOperation(threadId, operation, startTime)
            o.ndStartSecond = ndSystem.ndCurrentSecond()
            _lstOperation.Add(o)
            Return o
        End Function

        Public Sub ndRemove(op As clsOperation)
            _lstOperation.Remove(op)
        End Sub

        Public Sub ndRemove(currentTime As Decimal, minDurata As Decimal)
            ' Iterates backwards so RemoveAt does not shift entries not yet visited.
            For i As Integer = _lstOperation.Count - 1 To 0 Step -1
                Dim op As clsOperation = _lstOperation.Item(i)
                ' Only unfinished entries (ndEndSecond 0) open for more than minDurata are
                ' dropped.
                If op.ndEndSecond = 0 AndAlso (currentTime - op.ndStartSecond) > minDurata Then
                    _lstOperation.RemoveAt(i)
                End If
            Next
        End Sub

        Public Function ndCount() As Integer
            Return _lstOperation.Count
        End Function
    End Class

    Private _lstOperation As New clsListOperation()

    Protected Function ndOpStart(operation As String, startTime As Date) As clsOperation
        SyncLock Me
            ' Once more than 100 operations are open, those open longer than 3600 by
            ' ndCurrentSecond are pruned before adding, which bounds growth from starts that never
            ' end.
            If _lstOperation.ndCount > 100 Then
                _lstOperation.ndRemove(ndSystem.ndCurrentSecond(), 3600)
            End If

            ' Recording the thread id lets the same operation name run on several threads at once
            ' without clashing.
            Dim threadId As Integer = System.Threading.Thread.CurrentThread.ManagedThreadId
            Return _lstOperation.ndAdd(threadId, operation, startTime)
        End SyncLock
    End Function

    Protected Function ndOpEnd(operation As String) As clsOperation
        SyncLock Me
            Dim threadId As Integer = System.Threading.Thread.CurrentThread.ManagedThreadId
            Dim o As clsOperation = _lstOperation.ndFind(threadId, operation)
            o.ndEndSecond = ndSystem.ndCurrentSecond()
            ' The operation leaves the list once ended, so a second ndOpEnd for it throws.
            _lstOperation.ndRemove(o)
            Return o
        End SyncLock
    End Function

#End Region

End Class
End Namespace
