Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports Xunit

''' <summary>
''' What ns carries between the parts: bytes read back into objects and rows, mails, filters, PDF copies, and the TCP
''' channel between server and client.
''' </summary>
Public Class NsDatiTests
    <Fact>
    Public Sub Deserialize_GivesBackTheFilesHashes_RefusesAnyOtherType()
        ' The dictionary maps file names to byte arrays, alongside an Integer entry, and both must
        ' survive the round trip through ndSerialize and ndDeserialize.
        Dim hash As New Dictionary(Of String, Object) From {{"nsRifiutiP.exe", New Byte() {1, 2, 3}}, {"versione", 23}}
        Dim out As Dictionary(Of String, Object) = ns._byteArray.ndDeserialize(ns._object.ndSerialize(hash))
        Assert.Equal(New Byte() {1, 2, 3}, out("nsRifiutiP.exe"))
        Assert.Equal(23, out("versione"))
        ' A DataSet serializes fine, but ndDeserialize is expected to refuse it with
        ' SerializationException, so only some types are accepted on the way back.
        Assert.Throws(Of Runtime.Serialization.SerializationException)(Function() ns._byteArray.ndDeserialize(ns._object.ndSerialize(New DataSet)))
    End Sub

    <Fact>
    Public Sub BinaryRow_ATimeSpanColumnReadsBack()
        Dim dt As New DataTable
        dt.Columns.Add("durata", GetType(TimeSpan))
        dt.Columns.Add("nome", GetType(String))
        ' The writer appends rows one after another into ndDati. The reader reads them back in the
        ' same order into new rows of the same table, so both sides depend on the same column
        ' layout.
        Dim w As New ns.nsSerialize.clsBinaryWriter
        w.fnScrivi(dt.Rows.Add(New TimeSpan(1, 2, 3, 4, 5), "a"))
        w.fnScrivi(dt.Rows.Add(New TimeSpan(2, 0, 0), "b"))
        Dim r As New ns.nsSerialize.clsBinaryReader(w.ndDati)
        ' The first value has 1 day, 2 h, 3 min, 4 s and 5 ms, so the check also covers the
        ' milliseconds.
        For Each atteso In {New TimeSpan(1, 2, 3, 4, 5), New TimeSpan(2, 0, 0)}
            Dim dr As DataRow = dt.NewRow
            r.fnLeggi(dr)
            Assert.Equal(atteso, dr("durata"))
        Next
    End Sub

    <Fact>
    Public Sub Mail_SerializedKeepsItsBlindCopyRecipients()
        Dim mail As New ns.ndMail.clsMail("ufficio@example.org", "cliente@example.org", "DDT", "In allegato")
        mail.ndCcn = "archivio@example.org"
        ' A plain BinaryFormatter reads the bytes, so ndSerialize's output for a mail must be a
        ' standard BinaryFormatter stream. The blind copy lives in ndCcn, and the To address lives
        ' in ndBase.
        Dim copia As ns.ndMail.clsMail = New BinaryFormatter().Deserialize(New MemoryStream(ns._object.ndSerialize(mail)))
        Assert.Equal("cliente@example.org", copia.ndBase.To(0).Address)
        Assert.Equal("archivio@example.org", copia.ndCcn)
    End Sub

    <Fact>
    Public Sub Filter_NothingChildrenAreSkippedInTheFlatList()
        Dim a As New ns.clsFilter(ns.ndEnum.enFilterType._10_uguale, "cer", "150101")
        Dim b As New ns.clsFilter(ns.ndEnum.enFilterType._10_uguale, "anno", 2026)
        ' Nothing children sit at both levels. ndLstFilter is expected to flatten the tree into
        ' its leaves in order, a then b, skipping each Nothing.
        Dim f As New ns.clsFilterAnd(a, Nothing, New ns.clsFilterOr(Nothing, b))
        Assert.Equal({a, b}, f.ndLstFilter().ToArray)
    End Sub

    <Fact>
    Public Sub Pdf_DecryptWithTheOwnerPasswordGivesAnUnencryptedCopy()
        ' Builds a one-paragraph PDF in memory; doc.Close writes the finished file into ms.
        Dim ms As New MemoryStream
        Dim doc As New iTextSharp.text.Document
        iTextSharp.text.pdf.PdfWriter.GetInstance(doc, ms)
        doc.Open()
        doc.Add(New iTextSharp.text.Paragraph("prova"))
        doc.Close()
        ' The user and owner passwords are encrypted with AES 128, allowing printing only.
        Dim cifrato As Byte() = ns.ndPdf.ndEncrypt(ms.ToArray, "utente", "titolare", ns.ndPdf.enPdfPermissions.allow_printing, ns.ndPdf.enPdfEncryptionType.encryption_aes_128)
        Assert.True(New iTextSharp.text.pdf.PdfReader(cifrato, Text.Encoding.ASCII.GetBytes("titolare")).IsEncrypted)
        ' After ndDecrypt with the owner password, the copy opens with no password and is no
        ' longer marked as encrypted.
        Assert.False(New iTextSharp.text.pdf.PdfReader(ns.ndPdf.ndDecrypt(cifrato, "titolare")).IsEncrypted)
    End Sub

    ''' <summary>The client's two channels as clsTcpClient opens them: the channel's type, then the id (its ticket).</summary>
    Private Function fnCanale(porta As Integer, tipo As ns.enTcpChannelType, id As Integer, Optional msg As String = Nothing) As Net.Sockets.TcpClient
        ' The handshake is one byte for the channel type, then the Int32 id as four bytes from
        ' BinaryWriter, then an optional length-prefixed string. It goes out in a single Write, so
        ' a first message arrives together with the handshake.
        Dim cl As New Net.Sockets.TcpClient("127.0.0.1", porta)
        Dim ms As New MemoryStream
        Dim w As New BinaryWriter(ms)
        w.Write(CByte(tipo))
        w.Write(id)
        If msg IsNot Nothing Then w.Write(msg)
        cl.GetStream.Write(ms.ToArray, 0, CInt(ms.Length))
        Return cl
    End Function

    ''' <summary>Whether the server has a channel to send to the client with that id.</summary>
    Private Function fnRegistrato(server As ns.clsTcpListener(Of Int32), id As Integer) As Boolean
        Try
            ' Sending an empty message is the probe: a KeyNotFoundException means no channel is
            ' registered for the id, while a registered client does receive an empty message.
            server.ndSendMessage("", id)
            Return True
        Catch ex As KeyNotFoundException
            Return False
        End Try
    End Function

    Private Sub fnAttendi(condizione As Func(Of Boolean), perche As String)
        ' Polls every 100 ms and fails with perche once 10 s have passed.
        Dim fine As Date = Now.AddSeconds(10)
        Do Until condizione()
            Assert.True(Now < fine, perche)
            Threading.Thread.Sleep(100)
        Loop
    End Sub

    <Fact>
    Public Sub Tcp_TheFirstMessageComesWithTheHandshake_TheServerAnswers_AClientGoneConnectsAgain_ATakenIdIsClosed()
        Const porta As Integer = 18089
        Dim server As New ns.clsTcpListener(Of Int32)(porta)
        ' The event fires on the server's threads, and BlockingCollection lets the test thread
        ' wait for each message.
        Dim ricevuti As New Concurrent.BlockingCollection(Of String)
        AddHandler server.evMessageReceived, Sub(c, m) ricevuti.Add(m)
        ' Both rounds reuse id 7, so the second round only works if the server dropped the first
        ' round's channels once they were closed, which fnAttendi waits for.
        For i As Integer = 1 To 2
            Dim rx = fnCanale(porta, ns.enTcpChannelType.serverToClient, 7)
            Dim tx = fnCanale(porta, ns.enTcpChannelType.clientToServer, 7, "ciao " & i)
            Dim m As String = Nothing
            ' TryTake waits up to 10000 ms for the message carried by the handshake.
            Assert.True(ricevuti.TryTake(m, 10000))
            Assert.Equal("ciao " & i, m)
            server.ndSendMessage("chiudi", 7)
            ' ReadString expects BinaryWriter's length-prefixed string, so the server is expected
            ' to send in that format.
            Assert.Equal("chiudi", New BinaryReader(rx.GetStream).ReadString)
            rx.Close()
            tx.Close()
            fnAttendi(Function() Not fnRegistrato(server, 7), "the channels of a client gone are kept")
        Next

        ' a second client with an id that is taken is closed
        Dim primo = fnCanale(porta, ns.enTcpChannelType.serverToClient, 9)
        ' Waits until the first id-9 client is registered, so the second one is the duplicate and
        ' not the other way round.
        fnAttendi(Function() fnRegistrato(server, 9), "the client is not registered")
        Dim doppio = fnCanale(porta, ns.enTcpChannelType.serverToClient, 9)
        doppio.ReceiveTimeout = 10000
        ' A Read that returns 0 bytes means the server closed this connection; ReceiveTimeout
        ' keeps the wait to 10 s.
        Assert.Equal(0, doppio.GetStream.Read(New Byte(0) {}, 0, 1))
    End Sub
End Class
