Imports System.Net.Sockets
Imports System.IO
Imports System.Threading

''' <summary>
''' TCP server in which each client opens two connections, each announced by a first type byte and
''' then the client id of type T. On serverToClient connections the server writes messages to that
''' client. On clientToServer connections a dedicated thread reads the client's messages and raises
''' evMessageReceived for each one.
''' </summary>
Public Class clsTcpListener(Of T)

    Private _tcpListener As TcpListener
    ''' <summary>
    ''' Channels the server writes to, keyed by client id and filled from serverToClient
    ''' connections. All access is under SyncLock on this dictionary.
    ''' </summary>
    Private lstClientRx As Dictionary(Of T, clsTcpChannel(Of T)) = New Dictionary(Of T, clsTcpChannel(Of T))
    ''' <summary>
    ''' Channels the server reads from, keyed by client id and filled from clientToServer
    ''' connections.
    ''' </summary>
    Private lstClientTx As Dictionary(Of T, clsTcpChannel(Of T)) = New Dictionary(Of T, clsTcpChannel(Of T))

    ''' <summary>
    ''' Raised on the reading thread of the client that sent the message, so handlers must be
    ''' thread-safe. An exception in a handler is logged and does not stop that client's loop.
    ''' </summary>
    Public Event evMessageReceived(ByVal client As clsTcpChannel(Of T), ByVal msg As String)

    ''' <summary>
    ''' Listens on every local address at once and starts the first background acceptor thread;
    ''' Start throws if the port cannot be bound.
    ''' </summary>
    Public Sub New(ByVal port As Integer)
        Me._tcpListener = New TcpListener(System.Net.IPAddress.Any, port)
        Me._tcpListener.Start()

        Dim th As New System.Threading.Thread(AddressOf ndAccept)
        th.IsBackground = True
        th.Start()

    End Sub
    ''' <summary>
    ''' Each acceptor thread handles one connection. Right after accepting, it starts the next
    ''' acceptor, so new clients are accepted while this thread reads the handshake. For a
    ''' clientToServer connection, the thread then stays in the read loop for that client's whole
    ''' life.
    ''' </summary>
    Private Sub ndAccept()
        Dim tcpCl As TcpClient = Nothing
att1:
        Try
            tcpCl = Me._tcpListener.AcceptTcpClient()

            Dim th = New System.Threading.Thread(AddressOf Me.ndAccept)
            th.IsBackground = True
            th.Start()

            Dim ns As NetworkStream = tcpCl.GetStream
            ' Any other value, including -1 when the stream ends, matches no case, and this thread
            ' simply ends.
            Dim tcpChnType As enTcpChannelType = ns.ReadByte
            Select Case tcpChnType
                Case enTcpChannelType.serverToClient
                    Dim tcpChn As clsTcpChannel(Of T) = Me.ndNewClient(tcpCl)
                    SyncLock Me.lstClientRx
                        ' Add throws on an id that is already registered; the catch below then
                        ' closes this new connection.
                        Me.lstClientRx.Add(tcpChn.ndId, tcpChn)
                    End SyncLock
                Case enTcpChannelType.clientToServer
                    Dim tcpChn As clsTcpChannel(Of T) = Me.ndNewClient(tcpCl)
                    SyncLock Me.lstClientTx
                        Me.lstClientTx.Add(tcpChn.ndId, tcpChn)
                    End SyncLock
                    ' Blocks on this thread until the client disconnects.
                    Me.ndTcpListener(tcpChn)
            End Select

        Catch ex As Exception
            Dim log As New nsLog.clsLogToWindowsEvent(nsLog.enLogEntryType._1_debug)
            log.ndWrite(nsLog.enLogEntryType._4_errore, Now, "", "", "ndCore", "clsTcpListener.ndAccept", "", ex.ToString, Nothing, 0D)
            If Not IsNothing(tcpCl) Then
                ' the client was accepted, so the next acceptor is running already: this one closes the client and ends
                tcpCl.Close()
                Exit Sub
            End If

            ' Accepting itself failed, so no successor thread was started; this thread waits a
            ' minute and tries again.
            Threading.Thread.Sleep(60000)
            GoTo att1
        End Try

    End Sub
    ''' <summary>
    ''' Reads the client id that follows the type byte, in BinaryReader format for T: 4 bytes for
    ''' Int32, 8 bytes for Int64, or a length-prefixed string. Any other T throws.
    ''' </summary>
    Private Function ndNewClient(ByVal cl As TcpClient) As clsTcpChannel(Of T)

        ' Unbuffered: the channel's own reader must get the bytes that follow the id.
        Dim _BinReaderID As New BinaryReader(cl.GetStream)

        Dim id As Object
        If GetType(T) Is GetType(System.Int32) Then
            id = _BinReaderID.ReadInt32
        ElseIf GetType(T) Is GetType(System.Int64) Then
            id = _BinReaderID.ReadInt64
        ElseIf GetType(T) Is GetType(System.String) Then
            id = _BinReaderID.ReadString
        Else
            Throw New Exception("Tipo non gestito")
        End If

        ndNewClient = New clsTcpChannel(Of T)(cl, id)

    End Function
    Private Sub ndTcpListener(ByVal c As clsTcpChannel(Of T))

        Dim msg As String

        Do
            Try
                ' EndOfStreamException, raised when the client's stream ends, is also an
                ' IOException, so an ordinary disconnect lands in the handler below.
                msg = c.ndStreamR.ReadString
            Catch ex As IOException
                'ricevuto quando il socket è chiuso correttamente. Non è un errore !
                ' The client is gone: both its channels are closed and forgotten, so that it can connect again.
                Dim rx As clsTcpChannel(Of T) = Nothing
                SyncLock Me.lstClientTx
                    Me.lstClientTx.Remove(c.ndId)
                End SyncLock
                SyncLock Me.lstClientRx
                    ' A client may have opened only its reading channel, so the other channel is
                    ' removed and closed only if it exists.
                    If Me.lstClientRx.TryGetValue(c.ndId, rx) Then Me.lstClientRx.Remove(c.ndId)
                End SyncLock
                c.ndTcp.Close()
                If Not IsNothing(rx) Then rx.ndTcp.Close()
                Exit Sub
            End Try

            Try
                ' Handlers run here, one at a time, so a slow handler delays reading this client's
                ' next message.
                RaiseEvent evMessageReceived(c, msg)

            Catch ex As Exception
                Dim log As New nsLog.clsLogToWindowsEvent(nsLog.enLogEntryType._1_debug)
                log.ndWrite(nsLog.enLogEntryType._4_errore, Now, "", "", "ndCore", "ndTcpListener.evMessageReceived", "", ex.ToString, Nothing, 0D)
            End Try

        Loop

    End Sub

    ''' <summary>
    ''' Sends to every writing channel while holding the lock, so the set cannot change mid-loop;
    ''' one slow client delays everyone behind it.
    ''' </summary>
    Public Sub ndSendMessage(ByVal msg As String)

        SyncLock Me.lstClientRx
            For Each cl As clsTcpChannel(Of T) In Me.lstClientRx.Values
                Me.ndSendMessage(msg, cl)
            Next
        End SyncLock

    End Sub
    ''' <summary>
    ''' Ids are handled in order; an unknown id throws and the ids after it get nothing.
    ''' </summary>
    Public Sub ndSendMessage(ByVal msg As String, ByVal lstId As List(Of T))

        For Each id As T In lstId
            Me.ndSendMessage(msg, id)
        Next

    End Sub
    Public Sub ndSendMessage(ByVal msg As String, ByVal id As T)

        Dim cl As clsTcpChannel(Of T)
        SyncLock Me.lstClientRx
            ' The dictionary indexer throws KeyNotFoundException for an id that is not connected.
            cl = Me.lstClientRx(id)
        End SyncLock
        Me.ndSendMessage(msg, cl)
    End Sub

    Private Sub ndSendMessage(ByVal msg As String, ByVal cl As clsTcpChannel(Of T))

        ' Connected reflects the last socket operation, so a client that has just dropped may
        ' still pass this check. An IOException on write is only printed to debug output and is
        ' not reported to the caller.
        If cl.ndTcp.Connected Then
            Try
                cl.ndStreamW.Write(msg)
                cl.ndStreamW.Flush()
            Catch ex As IOException
                Debug.Print("eccezione")
            End Try
        End If

    End Sub
End Class
