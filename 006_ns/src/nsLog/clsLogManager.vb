' Logger bound to a source name that stamps each entry with the current time, the host name and
' the machine's IPv4 addresses before passing it to the writers held by the base class. Host name
' and IPs are looked up once and cached. Start/end entries rely on the base class's per-thread
' operation tracking, so ndWriteOpEnd must run on the thread that ran ndWriteOpStart for the same
' operation name.
Imports System.Net

Namespace nsLog
    Public Class clsLogManager
        Inherits clsLogManagerBase

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
        Public Property ndSource As String

        Public Sub New(source As String, ParamArray logWriter() As iLogWriter)
            MyBase.New(logWriter)
            ndSource = source
        End Sub

        Private _hostName As String = Nothing
        ''' <summary>
        ''' Resolved once under the instance lock; if resolution fails, the fallback string is
        ''' cached too, so the lookup is never retried.
        ''' </summary>
        Protected ReadOnly Property ndHostName() As String
            Get
                SyncLock Me
                    If IsNothing(_hostName) Then
                        Try
                            _hostName = Dns.GetHostName()
                        Catch ex As Exception
                            _hostName = "sconosciuto"
                            ' The error entry passes _hostName directly and an empty IP rather
                            ' than reading ndIp, which would call back into this lookup.
                            ndWrite(False, enLogEntryType._4_errore, Now, _hostName, "", ndSource, "ndHostName", "System.Net.Dns.GetHostName fallita", ex.ToString, Nothing, -1)
                        End Try
                    End If

                    Return _hostName
                End SyncLock
            End Get
        End Property


        Private _ip As String = Nothing
        ''' <summary>
        ''' Keeps only InterNetwork (IPv4) addresses of the host entry; this reads ndHostName while
        ''' holding the same lock, which the same thread may re-enter.
        ''' </summary>
        Protected ReadOnly Property ndIp() As String
            Get
                SyncLock Me
                    If IsNothing(_ip) Then
                        Try
                            Dim l As New List(Of String)
                            For Each i As IPAddress In Dns.GetHostEntry(ndHostName).AddressList
                                If i.AddressFamily = Net.Sockets.AddressFamily.InterNetwork Then
                                    l.Add(i.ToString)
                                End If
                            Next
                            _ip = l.ndToString("", "", ", ")
                        Catch ex As Exception
                            _ip = "sconosciuto"
                            ndWrite(False, enLogEntryType._4_errore, Now, "", _ip, ndSource, "ndIp", "System.Net.Dns.GetHostEntry(ndHostName).AddressList fallito", ex.ToString, Nothing, -1)
                        End Try
                    End If

                    Return _ip
                End SyncLock
            End Get
        End Property

        Public Overloads Sub ndWrite(logEntryType As enLogEntryType, operation As String, msg As String, Optional details As String = "")
            ' False means each writer's level filter applies; ndWriteInAllLogWriter passes True to
            ' bypass it.
            ndWrite(False, logEntryType, Now, ndHostName, ndIp, ndSource, operation, msg, details, Nothing, -1)
        End Sub

        Public Sub ndWriteInAllLogWriter(logEntryType As enLogEntryType, operation As String, msg As String, Optional details As String = "")
            ndWrite(True, logEntryType, Now, ndHostName, ndIp, ndSource, operation, msg, details, Nothing, -1)
        End Sub

        Public Sub ndWriteErr(msg As String, ex As Exception)
            Dim details As String = ""
            ' A missing exception still logs the message, with empty details.
            If Not IsNothing(ex) Then
                details = ex.ToString()
            End If

            ndWrite(False, enLogEntryType._4_errore, Now, ndHostName, ndIp, ndSource, "", msg, details, Nothing, -1)
        End Sub

        Public Sub ndWriteOpStart(operation As String, Optional details As String = "")
            Dim op As clsOperation = ndOpStart(operation, Now)
            ' The entry time is the operation's recorded start, the same Date given to ndOpStart.
            ndWrite(False, enLogEntryType._2_information, op.ndStartTime, ndHostName, ndIp, ndSource, operation, "start", details, Nothing, -1)
        End Sub

        Public Sub ndWriteOpEnd(operation As String, Optional details As String = "")
            Dim op As clsOperation = ndOpEnd(operation)
            ' The duration is the difference of the two ndSystem.ndCurrentSecond readings taken at
            ' start and end; ndOpEnd throws if no matching start exists for this thread.
            ndWrite(False, enLogEntryType._2_information, op.ndStartTime, ndHostName, ndIp, ndSource, operation, "end", details, Nothing, op.ndEndSecond - op.ndStartSecond)
        End Sub

    End Class
End Namespace
