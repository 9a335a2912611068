' Stand-in for SQL Server: listens for TDS on 127.0.0.1 and runs what SqlClient sends on PostgreSQL, through Npgsql.
' Usage:  TdsServer [port (1433)] [Npgsql connection string without user (Host=127.0.0.1;Port=5432;Database=postgres)]
'         TdsServer apply <file.sql> <database> <user> <password> [Npgsql connection string]   (runs a T-SQL script, GO between batches, $(DB) = database)
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Program
    Function Main(args() As String) As Integer
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        If args.Length >= 5 AndAlso args(0) = "apply" Then
            If args.Length > 5 Then Sessione.PgBase = args(5)
            Return Applica(args(1), args(2), args(3), args(4))
        End If
        Dim porta = If(args.Length > 0, CInt(args(0)), 1433)
        If args.Length > 1 Then Sessione.PgBase = args(1)
        Dim l As New TcpListener(IPAddress.Loopback, porta)
        l.Start()
        Console.WriteLine("TdsServer: 127.0.0.1:" & porta & " -> " & Sessione.PgBase)
        Do
            Dim c = l.AcceptTcpClient()
            Dim t As New Thread(Sub() Servi(c)) With {.IsBackground = True}
            t.Start()
        Loop
    End Function

    ''' <summary>Runs a T-SQL script through the same translation as the clients' batches.</summary>
    Private Function Applica(script As String, db As String, utente As String, pwd As String) As Integer
        Dim s As New Sessione(utente, pwd, "master")
        For Each b In Text.RegularExpressions.Regex.Split(File.ReadAllText(script).Replace("$(DB)", db), "^\s*GO\s*$", Text.RegularExpressions.RegexOptions.Multiline Or Text.RegularExpressions.RegexOptions.IgnoreCase)
            If b.Trim() = "" Then Continue For
            For Each r In s.Batch(b, Nothing)
                If r.Err IsNot Nothing Then
                    Console.Error.WriteLine("Msg " & r.Err.Numero & ": " & r.Err.Message & vbLf & b.Trim())
                    Return 1
                End If
            Next
        Next
        s.Chiudi()
        Return 0
    End Function

    Private Sub Servi(client As TcpClient)
        Dim s As Sessione = Nothing
        Try
            Using client
                Dim io As New TdsIo(client.GetStream()), tipo As Byte
                If io.Leggi(tipo) Is Nothing OrElse tipo <> &H12 Then Return
                ' PRELOGIN: version 11.0.3128, no encryption, no MARS
                io.B(0, 0, 26, 0, 6, 1, 0, 32, 0, 1, 2, 0, 33, 0, 1, 3, 0, 34, 0, 0, 4, 0, 34, 0, 1, &HFF, 11, 0, &HC, &H38, 0, 0, 2, 0, 0)
                io.Invia()
                Dim d = io.Leggi(tipo)
                If d Is Nothing OrElse tipo <> &H10 Then Return
                Dim campo = Function(k As Integer) Encoding.Unicode.GetString(d, BitConverter.ToUInt16(d, 36 + 4 * k), 2 * BitConverter.ToUInt16(d, 38 + 4 * k))
                Dim pwdB = Enumerable.Range(0, 2 * BitConverter.ToUInt16(d, 46)).Select(Function(k)
                                                                                        Dim b = d(BitConverter.ToUInt16(d, 44) + k) Xor &HA5
                                                                                        Return CByte(((b << 4) And &HF0) Or (b >> 4))
                                                                                    End Function).ToArray()
                Dim utente = campo(1), db = campo(8)
                Try
                    s = New Sessione(utente, Encoding.Unicode.GetString(pwdB), db)
                Catch ex As SqlErr
                    io.Messaggio(If(ex.Numero = 911, 4060, ex.Numero), ex.Message, 14) : io.Done(2, 0) : io.Invia()
                    Return
                End Try
                io.EnvChange(1, s.Database, "master")
                io.Messaggio(5701, "Changed database context to '" & s.Database & "'.", 0)
                io.EnvChangeBin(7, {9, 4, &HD0, 0, &H34}, {})
                io.EnvChange(2, "us_english", "")
                io.Messaggio(5703, "Changed language setting to us_english.", 0)
                io.Token(&HAD, Sub(t)
                                   t.B(1, &H74, 0, 0, 4) : t.BStr("Microsoft SQL Server") : t.B(11, 0, &HC, &H38)
                               End Sub)
                io.EnvChange(4, BitConverter.ToInt32(d, 8).ToString(), "4096")
                io.Done(0, 0)
                io.Invia()
                Do
                    d = io.Leggi(tipo)
                    If d Is Nothing Then Exit Do
                    If io.ResetConnection Then s.Reset() : io.EnvChangeBin(18, {}, {})
                    Select Case tipo
                        Case 1 : SqlBatch(io, s, d)
                        Case 3 : Rpc(io, s, d)
                        Case 14 : Tm(io, s, d)
                        Case Else : io.Done(&H20, 0)
                    End Select
                    io.Invia()
                Loop
            End Using
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is SocketException
        Catch ex As Exception
            Console.Error.WriteLine(ex.ToString())
        Finally
            If s IsNot Nothing Then s.Chiudi()
        End Try
    End Sub

    Private Sub SqlBatch(io As TdsIo, s As Sessione, d() As Byte)
        Dim r As New TdsReader(d)
        r.SaltaHeaders()
        Scrivi(io, s, s.Batch(Encoding.Unicode.GetString(d, r.p, d.Length - r.p), Nothing), &HFD)
        io.Done(If(s.InTx, 4, 0), 0)
    End Sub

    ''' <summary>Results: metadata and rows, then a DONE per statement with its row count; errors as ERROR tokens.</summary>
    Private Sub Scrivi(io As TdsIo, s As Sessione, ris As List(Of Risultato), done As Byte)
        For Each x In ris
            If x.Err IsNot Nothing Then
                io.Messaggio(x.Err.Numero, x.Err.Message) : io.Done(3, 0, done) : Continue For
            End If
            If x.NuovoDb IsNot Nothing Then io.EnvChange(1, x.NuovoDb, "master")
            If x.Cols IsNot Nothing Then
                io.ColMetadata(x.Cols)
                For Each v In x.Rows
                    io.B(&HD1)
                    For k = 0 To v.Length - 1 : io.Valore(x.Cols(k), v(k)) : Next
                Next
            End If
            io.B(done) : io.U16(If(x.Count >= 0, &H11, 1)) : io.U16(If(x.Cols IsNot Nothing, &HC1, 0)) : io.I64(Math.Max(0, x.Count))
        Next
    End Sub

    Private Sub Rpc(io As TdsIo, s As Sessione, d() As Byte)
        Dim r As New TdsReader(d)
        r.SaltaHeaders()
        Dim l = r.U16(), nome = If(l = &HFFFF, "#" & r.U16(), r.Str(l))
        r.U16()
        Dim pars As New List(Of Parametro)
        While r.p < d.Length AndAlso d(r.p) <> &H80 AndAlso d(r.p) <> &HFF
            Dim p As New Parametro With {.Nome = r.Str(r.U8())}
            p.Uscita = (r.U8() And 1) <> 0
            p.Tipo = r.TypeInfo() : p.Valore = r.Valore(p.Tipo)
            pars.Add(p)
        End While
        If nome = "#10" OrElse nome.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            Scrivi(io, s, s.Batch(CStr(pars(0).Valore), pars.Skip(2).ToDictionary(Function(p) p.Nome.ToLowerInvariant())), &HFF)
        ElseIf nome.StartsWith("#") Then
            ' Among calls by procedure ID only sp_executesql (ID 10) is served; SQL Server also
            ' serves the others, such as sp_prepare, sp_execute and the cursor procedures, while
            ' here they get error 2812.
            io.Messaggio(2812, "Could not find stored procedure '" & nome & "'.") : io.Done(3, 0, &HFF)
        ElseIf nome.StartsWith("sp_refresh", StringComparison.OrdinalIgnoreCase) Then
            ' sp_refreshview / sp_refreshsqlmodule: PostgreSQL keeps the definitions current itself
        Else
            Scrivi(io, s, {s.Procedura(nome, pars)}.ToList(), &HFF)
            For k = 0 To pars.Count - 1
                If Not pars(k).Uscita Then Continue For
                io.B(&HAC) : io.U16(k) : io.BStr(pars(k).Nome) : io.B(1) : io.I32(0) : io.U16(1)
                Dim c = pars(k).Tipo
                If c.Tipo = &HA7 OrElse c.Tipo = &HAF OrElse c.Tipo = &HEF Then c = New Col(&HE7, c.Len)
                io.TypeInfo(c) : io.Valore(c, pars(k).Valore)
            Next
        End If
        ' The RETURNSTATUS value is always 0 here, whereas SQL Server sends the value the
        ' procedure gave with RETURN.
        io.B(&H79) : io.I32(0)
        io.Done(If(s.InTx, 4, 0), 0, &HFE)
    End Sub

    ''' <summary>Transaction manager: begin, commit, rollback, each answered with its ENVCHANGE and the 8-byte descriptor.</summary>
    Private Sub Tm(io As TdsIo, s As Sessione, d() As Byte)
        Dim r As New TdsReader(d)
        r.SaltaHeaders()
        Dim req = r.U16()
        Try
            Select Case req
                Case 5
                    s.Inizia()
                    io.EnvChangeBin(8, BitConverter.GetBytes(s.TxId), {})
                Case 7, 8
                    Dim nome = r.Str(r.U8())
                    ' SQL Server accepts a savepoint name in transaction manager commit and
                    ' rollback requests; this stub rejects any non-empty name.
                    If nome <> "" Then Throw New SqlErr(6401, "Savepoints are not supported by the stand-in.")
                    Dim vecchio = s.TxId
                    s.Fine(req = 7)
                    io.EnvChangeBin(If(req = 7, 9, 10), {}, BitConverter.GetBytes(vecchio))
                    If r.p < d.Length AndAlso (r.U8() And 1) <> 0 Then s.Inizia() : io.EnvChangeBin(8, BitConverter.GetBytes(s.TxId), {})
                Case Else
                    ' Requests other than begin (5), commit (7) and rollback (8) fail here with
                    ' 40000, while SQL Server also handles others such as saving a savepoint or
                    ' promoting the transaction.
                    Throw New SqlErr(40000, "Transaction manager request " & req & " is not supported by the stand-in.")
            End Select
            io.Done(If(s.InTx, 4, 0), 0)
        Catch ex As SqlErr
            io.Messaggio(ex.Numero, ex.Message) : io.Done(2, 0)
        End Try
    End Sub
End Module
