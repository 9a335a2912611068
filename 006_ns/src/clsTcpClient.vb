' Client side of a two-connection TCP protocol: the constructor opens two sockets to the same host
' and port, one for messages from the server and one for messages to it. On each socket it first
' sends a handshake of one channel-type byte followed by the client id. A background thread then
' reads length-prefixed strings from the receive channel and raises evMessageReceived for each
' one, while ndSendMessage writes to the send channel. clsTcpChannel keeps one connected socket
' together with a buffered reader and writer on its stream.
Imports System.IO
Imports System.Net.Sockets
Imports System.Threading

Public Class clsTcpChannel(Of T)
    ''' <summary>
    ''' Typed Object although the constructor takes a T; the ndId property of clsTcpClient converts
    ''' it back to T.
    ''' </summary>
    Public ndId As Object
    Public ndTcp As TcpClient
    Public ndStreamW As BinaryWriter
    Public ndStreamR As BinaryReader

    Public Sub New(cl As TcpClient, id As T)
        ndId = id
        ndTcp = cl
        ' Reader and writer each get their own BufferedStream over the same network stream, so
        ' written data goes out only on Flush.
        ndStreamW = New BinaryWriter(New BufferedStream(cl.GetStream))
        ndStreamR = New BinaryReader(New BufferedStream(cl.GetStream))
    End Sub
End Class

Public Class clsTcpClient(Of T)
    Private ndTCPChannelRx As clsTcpChannel(Of T)
    Private ndTCPChannelTx As clsTcpChannel(Of T)
    Public Event evMessageReceived(sender As clsTcpClient(Of T), msg As String)

    Sub New(host As String, port As Integer, id As T)
        Dim cl As TcpClient
        Dim thRead As Thread

        'canale a cui connettersi per ricevere i messaggi dal server
        cl = New TcpClient
        ' The receive channel connects first and the send channel second; both carry the same id
        ' and differ only in the leading type byte.
        cl.Connect(host, port)
        ndTCPChannelRx = ndNewConnect(cl,
                            enTcpChannelType.serverToClient,
                            id)

        'canale per inviare messaggi al server
        cl = New TcpClient
        cl.Connect(host, port)
        ndTCPChannelTx = ndNewConnect(cl,
                            enTcpChannelType.clientToServer,
                            id)

        'lettura thread
        thRead = New Thread(AddressOf ndRead)
        ' A background thread does not keep the process alive; it starts only after both channels
        ' have finished their handshake.
        thRead.IsBackground = True
        thRead.Start()
    End Sub

    Private Function ndNewConnect(cl As TcpClient,
                                  tcpChannelType As enTcpChannelType,
                                  id As T) As clsTcpChannel(Of T)
        Dim stream As BinaryWriter
        Dim o As Object

        'Sender information to server
        'channel id
        stream = New BinaryWriter(New BufferedStream(cl.GetStream))
        stream.Write(CType(tcpChannelType, Byte))
        'client id
        o = id
        ' Only Integer (4 bytes), Long (8 bytes) and String (length-prefixed) ids can be written;
        ' for any other T the throw happens after the socket is already connected.
        If GetType(T) Is GetType(Integer) Then
            stream.Write(CType(o, Integer))
        ElseIf GetType(T) Is GetType(Long) Then
            stream.Write(CType(o, Long))
        ElseIf GetType(T) Is GetType(String) Then
            stream.Write(CType(o, String))
        Else
            Throw New Exception("Tipo non gestito")
        End If

        stream.Flush()
        Return New clsTcpChannel(Of T)(cl, id)
    End Function

    ReadOnly Property ndId As T
        Get
            Return ndTCPChannelRx.ndId
        End Get
    End Property

    Private Sub ndRead()
        Dim msg As String

        While (True)
            Try
                ' ReadString reads the 7-bit length prefix and UTF-8 text that
                ' BinaryWriter.Write(String) produces; EndOfStreamException derives from
                ' IOException, so a closed connection also ends the loop and the thread.
                msg = ndTCPChannelRx.ndStreamR.ReadString
            Catch ex As IOException
                Exit While
            End Try
            ' Raised on the reader thread, so handlers run outside the thread that created the
            ' client.
            RaiseEvent evMessageReceived(Me, msg)
        End While
    End Sub

    Function ndSendMessage(msg As String) As clsTcpChannel(Of T)
        ndTCPChannelTx.ndStreamW.Write(msg)
        ' Without this Flush the message would wait in the BufferedStream.
        ndTCPChannelTx.ndStreamW.Flush()
        Return ndTCPChannelTx
    End Function
End Class
