Imports System.IO
Imports System.Runtime.Remoting
Imports nsServer
Imports Xunit

''' <summary>
''' The server program started through its real start (ZENLEVIO's assembly handed to nsServer's start), on the
''' database stand-in, called by remoting on its loopback port as the client calls it.
''' </summary>
Public Class ServerFixture
    ''' <summary>
    ''' The remoting proxy of the server's remObject and the ticket of the logged-in session; every
    ''' helper below passes this ticket.
    ''' </summary>
    Public RO As clsRemObject
    Public ticket As clsTicket
    ''' <summary>
    ''' The source and target template folders under _clientUpdate, whose sync the start performs.
    ''' </summary>
    Public modelliSrc, modelli As String

    Public Sub New()
        ' The folders go under the folder of the nsServer assembly. CreateDirectory also returns
        ' folders that already exist, so a second run reuses them.
        Dim cartella As String = Path.GetDirectoryName(GetType(clsRemObject).Assembly.Location)
        modelliSrc = Directory.CreateDirectory(Path.Combine(cartella, "_clientUpdate", "modelliSrc")).FullName
        modelli = Directory.CreateDirectory(Path.Combine(cartella, "_clientUpdate", "modelli")).FullName
        ' for the start's sync of modelli: a file only in modelli, a new one and a changed one in modelliSrc
        File.WriteAllText(Path.Combine(modelli, "soloModelli.txt"), "solo qui")
        ' cambiato.txt exists in both folders. The source copy is dated one minute ahead, so it is
        ' newer than the target copy and counts as changed.
        File.WriteAllText(Path.Combine(modelli, "cambiato.txt"), "prima")
        File.WriteAllText(Path.Combine(modelliSrc, "cambiato.txt"), "dopo")
        File.SetLastWriteTime(Path.Combine(modelliSrc, "cambiato.txt"), Now.AddMinutes(1))
        File.WriteAllText(Path.Combine(modelliSrc, "nuovo.txt"), "nuovo")
        ' nuovo.txt must be absent from modelli before the start, so that its arrival shows the
        ' sync. File.Delete does nothing when the file is not there.
        File.Delete(Path.Combine(modelli, "nuovo.txt"))
        Dim errore As Exception = Nothing
        ' The start runs on a background thread, so the fixture goes on while it runs and the
        ' thread does not keep the test process alive. Any exception it throws is kept in errore.
        Dim th As New Threading.Thread(Sub()
                                           Try
                                               modAvvio.start({"/service"}, GetType(ZENLEVIO.clsFP).Assembly)
                                           Catch ex As Exception
                                               errore = ex
                                           End Try
                                       End Sub) With {.IsBackground = True}
        th.Start()
        ' Waits up to 100 × 200 ms, about 20 seconds, for the start to publish remObject or to
        ' fail. A failure is rethrown, and a further half second passes before connecting.
        For i = 1 To 100
            If Not IsNothing(modAvvio.remObject) OrElse Not IsNothing(errore) Then Exit For
            Threading.Thread.Sleep(200)
        Next
        If Not IsNothing(errore) Then Throw errore
        Threading.Thread.Sleep(500)
        ' A .NET remoting TCP proxy on loopback, at the port read from the server's config, the
        ' way a client reaches the server.
        RO = CType(RemotingServices.Connect(GetType(clsRemObject), "tcp://127.0.0.1:" & modAvvio.config("portaServer") & "/remObject"), clsRemObject)
        ' fnConnetti with Nothing opens a session; every later call carries its ticket.
        ticket = RO.fnConnetti(Nothing).ticket
        ' The login sends the SHA1 hash of the UTF-8 password and the password itself, with the
        ' ticket in the parameter dictionary.
        Dim ris = RO.fnLoginTest(New nsLogin.clsLoginTestPar("Amministratore", fnHash("admin"), "admin", New Dictionary(Of String, Object) From {{"ticket", ticket}}))
        If Not ris.autorizzato Then Throw New Exception("login")
    End Sub

    Public Shared Function fnHash(pwd As String) As Byte()
        Return ns._byteArray.ndHashSHA1(ns._string.ndToByteArray(pwd, ns.ndEnum.enTextEncoding.UTF8))
    End Function

    ''' <summary>
    ''' The record helpers wrap the remote calls with the shared ticket, and pass an empty parameter
    ''' dictionary when none is given.
    ''' </summary>
    Public Function fnNew(tabella As String, Optional lstPar As Dictionary(Of String, Object) = Nothing) As ns.nsDB.clsDati
        Return RO.fnNewRecord(ticket, New clsRemObjectB.clsNewRecordPar(tabella, True, If(lstPar, New Dictionary(Of String, Object)))).dati
    End Function

    Public Function fnSave(dati As ns.nsDB.clsDati, Optional lstPar As Dictionary(Of String, Object) = Nothing) As clsFunzioniCustom.clsSalvaRis
        Return RO.fnSaveRecord(ticket, New clsRemObjectB.clsSaveRecordPar(dati, If(lstPar, New Dictionary(Of String, Object))))
    End Function

    Public Function fnRead(tabella As String, id As Long, Optional lstPar As Dictionary(Of String, Object) = Nothing) As ns.nsDB.clsDati
        Return RO.fnReadRecord(ticket, New clsRemObjectB.clsReadRecordPar(id, tabella, If(lstPar, New Dictionary(Of String, Object)))).dati
    End Function

    Public Function fnDelete(tabella As String, id As Long) As clsFunzioniCustom.clsEliminaRis
        Return RO.fnDeleteRecord(ticket, New clsRemObjectB.clsDeleteRecordPar With {.nomeTabella = tabella, .id = id})
    End Function

    ''' <summary>
    ''' A new, unsaved azienda with one aziende_sedi row for each flag, True marking a legal seat,
    ''' all in Padova.
    ''' </summary>
    Public Function fnAzienda(nome As String, ParamArray sediLegali() As Boolean) As ns.nsDB.clsDati
        Dim az = fnNew("aziende")
        az("ragioneSociale") = nome
        For Each legale In sediLegali
            Dim r = az.lstTabelleMolti("aziende_sedi").newRow()
            r("sedeLegale") = legale
            r("comune") = "Padova"
        Next
        Return az
    End Function
End Class

''' <summary>
''' One ServerFixture is built for the whole "server" collection, so the server starts and logs in
''' once for every test in ServerTests.
''' </summary>
<CollectionDefinition("server")>
Public Class ServerCollection
    Implements ICollectionFixture(Of ServerFixture)
End Class

<Collection("server")>
Public Class ServerTests
    Private s As ServerFixture
    Public Sub New(s As ServerFixture)
        Me.s = s
    End Sub

    <Fact>
    Public Sub Start_SyncsModelli_NewAndChangedFilesCome_AFileOnlyInModelliStays()
        ' Checks the constructor's setup after the start: the new file was copied, the changed
        ' file was overwritten, and the file found only in modelli was kept.
        Assert.Equal("nuovo", File.ReadAllText(Path.Combine(s.modelli, "nuovo.txt")))
        Assert.Equal("dopo", File.ReadAllText(Path.Combine(s.modelli, "cambiato.txt")))
        Assert.Equal("solo qui", File.ReadAllText(Path.Combine(s.modelli, "soloModelli.txt")))
    End Sub

    <Fact>
    Public Sub Login_GoodPasswordIn_WrongPasswordOut()
        ' A new session's login list shows Amministratore but not prg, yet prg can still log in
        ' with its password, while a wrong password is refused.
        Dim t = s.RO.fnConnetti(Nothing)
        Assert.Contains("Amministratore", t.lstLogin)
        Assert.DoesNotContain("prg", t.lstLogin)
        Dim par = New Dictionary(Of String, Object) From {{"ticket", t.ticket}}
        Assert.False(s.RO.fnLoginTest(New nsLogin.clsLoginTestPar("Amministratore", ServerFixture.fnHash("sbagliata"), "sbagliata", par)).autorizzato)
        Dim ris = s.RO.fnLoginTest(New nsLogin.clsLoginTestPar("prg", ServerFixture.fnHash("prg"), "prg", par))
        Assert.True(ris.autorizzato)
        Assert.Equal("prg", ris.userInfo.userName)
    End Sub

    <Fact>
    Public Sub Azienda_WithTwoSedi_SavedReadAndDeleted_TwoSediLegaliRefused()
        ' One legal seat and one other: the azienda is saved, read back with both seats, then
        ' deleted along with its seats.
        Dim az = s.fnAzienda("Rossi Srl", True, False)
        Assert.Equal(clsRemObjectB.enEsitoSalvataggio.salvato, s.fnSave(az).esitoSalvataggio)
        Dim letto = s.fnRead("aziende", az.id)
        Assert.Equal("Rossi Srl", letto("ragioneSociale"))
        Assert.Equal(2, letto.lstTabelleMolti("aziende_sedi").lstRecord.Count)
        Assert.Equal(clsFunzioniCustom.enEsitoElimina.eliminato, s.fnDelete("aziende", az.id).esitoElimina)
        Assert.Equal(0, CInt(modAvvio.db.fnExeScalar("select count(*) from aziende_sedi where id_Padre = " & az.id)))

        ' Two legal seats make the save fail with field errors, and no azienda row is written.
        Dim due = s.fnAzienda("Bianchi Spa", True, True)
        Dim ris = s.fnSave(due)
        Assert.Equal(clsRemObjectB.enEsitoSalvataggio.erroriNeiCampi, ris.esitoSalvataggio)
        Assert.Equal(0, CInt(modAvvio.db.fnExeScalar("select count(*) from aziende where id = " & due.id)))
    End Sub

    <Fact>
    Public Sub CopyRecord_GivesNewIdsAndTheSameValues()
        Dim az = s.fnAzienda("Verdi Snc", True)
        s.fnSave(az)
        ' The copy gets a new id, its seat points at that new id, and the copy can itself be
        ' saved.
        Dim copia = s.RO.fnCopyRecord(s.ticket, New clsRemObjectB.clsCopyRecordPar(az.id, "aziende", New Dictionary(Of String, Object))).dati
        Assert.NotEqual(az.id, copia.id)
        Assert.Equal("Verdi Snc", copia("ragioneSociale"))
        Dim sede = copia.lstTabelleMolti("aziende_sedi").lstRecord(0)
        Assert.Equal(copia.id, sede("id_Padre"))
        Assert.Equal(clsRemObjectB.enEsitoSalvataggio.salvato, s.fnSave(copia).esitoSalvataggio)
    End Sub

    ''' <summary>
    ''' A DDT with one bancali article and both list fields set to 0.
    ''' </summary>
    Private Function fnDdt(protocollo As Integer, data As Date, idDes As Long, quantita As Decimal) As ns.nsDB.clsDati
        Dim d = s.fnNew("ddt")
        d("protocollo") = protocollo
        d("data") = data
        d("id_Aziende__Des") = idDes
        d("ls_trasportoACuraDi") = 0
        d("ls_causaleTrasporto") = 0
        Dim a = d.lstTabelleMolti("ddt_articoli").newRow()
        a("articolo") = "bancali"
        a("quantita") = quantita
        Return d
    End Function

    <Fact>
    Public Sub Ddt_ProtocolloRepeatedInTheYearRefused_InAnotherYearAccepted_ZeroQuantityRefused()
        Dim az = s.fnAzienda("Destinatario Srl", True)
        s.fnSave(az)
        ' A random protocollo between 100000 and 899999 keeps this test away from numbers already
        ' saved in the database.
        Dim n As Integer = New Random().Next(100000, 900000)
        ' With the same protocollo, the DDT is accepted in March 2024, refused in September 2024
        ' and accepted again in 2025. A zero quantity is refused.
        Assert.Equal(clsRemObjectB.enEsitoSalvataggio.salvato, s.fnSave(fnDdt(n, New Date(2024, 3, 1), az.id, 5)).esitoSalvataggio)
        Dim ris = s.fnSave(fnDdt(n, New Date(2024, 9, 1), az.id, 5))
        Assert.Equal(clsRemObjectB.enEsitoSalvataggio.erroriNeiCampi, ris.esitoSalvataggio)
        Assert.Equal(clsRemObjectB.enEsitoSalvataggio.salvato, s.fnSave(fnDdt(n, New Date(2025, 3, 1), az.id, 5)).esitoSalvataggio)
        Assert.Equal(clsRemObjectB.enEsitoSalvataggio.erroriNeiCampi, s.fnSave(fnDdt(n + 1, New Date(2025, 3, 1), az.id, 0)).esitoSalvataggio)
    End Sub

    <Fact>
    Public Sub Formulario_RefusedWithoutCodiceCliente_OrWithoutItsStatoFisico_AcceptedWithBoth()
        Dim lstPar As New Dictionary(Of String, Object) From {{"tipoRecord", 1}}
        Dim f = s.fnNew("formulari", lstPar)
        f("dataRegistrazione") = Now.Date
        f("cer") = "150101"
        f("quantitaKg") = 100
        ' The server runs in this process, so the test edits its in-memory config directly. It
        ' saves first without codiceCliente and without statoFisico, then with statoFisico only,
        ' then with both.
        modAvvio.config.ndLstItem.Remove("codiceCliente")
        Dim ris = s.fnSave(f, lstPar)
        Assert.Equal(clsRemObjectB.enEsitoSalvataggio.erroriNeiCampi, ris.esitoSalvataggio)
        Assert.Contains(ris.lstCampiErrori.Cast(Of ns.nsDB.clsCampoErrore)(), Function(e) e.colName = "statoFisico")
        f("statoFisico") = 1
        ris = s.fnSave(f, lstPar)
        Assert.Equal(clsRemObjectB.enEsitoSalvataggio.erroriNeiCampi, ris.esitoSalvataggio)
        Assert.Contains(ris.lstCampiErrori.Cast(Of ns.nsDB.clsCampoErrore)(), Function(e) e.descr.Contains("codice cliente"))
        modAvvio.config("codiceCliente") = "demoND184362012"
        Try
            Assert.Equal(clsRemObjectB.enEsitoSalvataggio.salvato, s.fnSave(f, lstPar).esitoSalvataggio)
        Finally
            ' The code is removed again whatever the outcome, so later tests find the config
            ' without one.
            modAvvio.config.ndLstItem.Remove("codiceCliente")
        End Try
    End Sub

    <Fact>
    Public Sub Document_SavedReadsBack()
        ' The document is stored from its bytes and read back with the same bytes; the name read
        ' back has no .txt extension.
        Dim id = s.RO.fnNewDoc(s.ticket, New clsRemObjectB.clsNewDocPar("verbale.txt", False, New Byte() {1, 2, 3, 4})).id
        Dim doc = s.RO.fnReadDoc(s.ticket, New clsRemObjectB.clsReadDocPar(id))
        Assert.Equal(New Byte() {1, 2, 3, 4}, doc.data)
        Assert.Equal("verbale", doc.name)
    End Sub

    <Fact>
    Public Sub Delete_RefusedWhileAnotherTablePointsAtTheRecord()
        Dim az = s.fnAzienda("Puntata Srl", True)
        s.fnSave(az)
        ' A DDT that points at the azienda as destinatario makes the azienda's delete fail with
        ' erroreRecordCollegati, and the azienda row stays.
        s.fnSave(fnDdt(New Random().Next(100000, 900000), New Date(2023, 5, 5), az.id, 1))
        Assert.Equal(clsFunzioniCustom.enEsitoElimina.erroreRecordCollegati, s.fnDelete("aziende", az.id).esitoElimina)
        Assert.Equal(1, CInt(modAvvio.db.fnExeScalar("select count(*) from aziende where id = " & az.id)))
    End Sub
End Class
