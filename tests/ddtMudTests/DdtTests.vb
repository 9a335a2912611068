Imports nsClient.modAvvio
Imports Xunit

''' <summary>
''' The DDT job as a user does it in the running client, behind the expiry check, on the
''' real server: the DDT button, the list, the edit form with its pickers and articoli grid, Salva,
''' Modifica, Stampa through the Word stand-in.
''' </summary>
<Collection("client")>
Public Class DdtTests
    Private c As ClientFixture
    ''' <summary>
    ''' One generator shared by all tests. n in 100000..899999 (the upper bound of Next is
    ''' exclusive) makes protocolli and company names unlikely to repeat across tests and runs on
    ''' the same server database.
    ''' </summary>
    Private Shared caso As New Random

    Public Sub New(c As ClientFixture)
        Me.c = c
    End Sub

    ''' <summary>A company saved through the server, with one site (the registered office when legale).</summary>
    Private Function fnAzienda(nome As String, piva As String, legale As Boolean, indirizzo As String, comune As String) As Long
        ' A new record built by the server with its id. Its aziende_sedi child table receives the
        ' one site, and the company and its site are saved together in one fnSaveRecord call.
        Dim az = RO.fnNewRecord("aziende", True, New Dictionary(Of String, Object)).dati
        az("ragioneSociale") = nome
        az("partitaIva") = piva
        az("codiceFiscale") = piva
        Dim r = az.lstTabelleMolti("aziende_sedi").newRow()
        r("sedeLegale") = legale
        r("indirizzo") = indirizzo
        r("nCivico") = "7"
        r("cap") = "35100"
        r("comune") = comune
        r("provincia") = "PD"
        Assert.Equal(nsServer.clsRemObjectB.enEsitoSalvataggio.salvato, RO.fnSaveRecord(az, az, Nothing).esitoSalvataggio)
        ' as frmMAziende does after a save: the client's list of companies is read again
        Dim l = GetType(nsRifiutiP.frmAvvio).Assembly.GetType("nsRifiutiP.l")
        ' The class l is looked up by name in the client program's assembly. The call on its
        ' shared aziende field is late-bound.
        l.GetField("aziende").GetValue(Nothing).fnClear()
        Return az.id
    End Function

    Private Shared Function fnId(nomeTabella As String, idPadre As Long) As Long
        ' A company saved by fnAzienda has one site, so the smallest child id is that site. The
        ' destinatario picker's sites list needs it.
        Return CLng(db.fnExeScalar("select min(id) from " & nomeTabella & " where id_Padre = " & idPadre))
    End Function

    Private Shared Sub fnTesto(f As Form, nome As String, testo As String)
        ' The cast fails unless the field is an ndTextBox. The text is set directly, as typed,
        ' without validation by the test.
        DirectCast(Avvio.fnCampo(f, nome), nsControls.ndTextBox).Text = testo
    End Sub

    Private Shared Sub fnScelta(f As Form, nome As String, voce As String)
        ' The field is a composite control, and its first inner ComboBox is used. The item is
        ' matched by its displayed text, and the first match wins. An absent item throws, naming
        ' both the item and the field.
        Dim cmb As ComboBox = DirectCast(Avvio.fnCampo(f, nome), Control).Controls.OfType(Of ComboBox).First
        For i = 0 To cmb.Items.Count - 1
            If cmb.Items(i).ToString = voce Then cmb.SelectedIndex = i : Return
        Next
        Throw New Exception(voce & " non in " & nome)
    End Sub

    ''' <summary>In the companies' list, the name of that company typed in the filter.</summary>
    Private Shared Sub fnFiltra(v As Form, id As Long)
        ' The name is read from the database, so the filter matches the company just saved. The
        ' row is then among those the list shows when fnScegli looks for it.
        DirectCast(Avvio.fnCampo(v, "fltRagioneSociale"), Control).Text = CStr(db.fnExeScalar("select ragioneSociale from aziende where id = " & id))
    End Sub

    ''' <summary>Clicks the search button of a field.</summary>
    Private Shared Sub fnSfoglia(f As Form, nome As String)
        ' The search button is the first Button inside the field's composite control.
        DirectCast(Avvio.fnCampo(f, nome), Control).Controls.OfType(Of Button).First.PerformClick()
    End Sub

    ''' <summary>Types one row in the articoli grid.</summary>
    Private Shared Sub fnArticolo(f As Form, articolo As String, um As String, quantita As String)
        ' Each call adds a new grid row and fills its cells by column name. The quantity is text
        ' as the user types it, for example "250,5", which the save is expected to store as 250.5.
        Dim g As DataGridView = Avvio.fnCampo(f, "ddt_articoli")
        Dim r As DataGridViewRow = g.Rows(g.Rows.Add())
        r.Cells("articolo").Value = articolo
        r.Cells("unitaMisura").Value = um
        r.Cells("quantita").Value = quantita
    End Sub

    ''' <summary>
    ''' The DDT list opened from the main window's button, Nuovo, and the form filled as the user fills
    ''' it: destinatario and its site, vettore through the pickers, the lists, the articoli typed in; luogo di
    ''' compilazione, targa and note only when facoltativi.
    ''' </summary>
    Private Function fnNuovoDdt(f As Form, protocollo As Integer, data As String, idDes As Long, idVet As Long, articoli As String()(), Optional facoltativi As Boolean = True) As Form
        ' Each click runs under fnSenzaDialoghi, so an unexpected message box fails the test
        ' rather than blocking it.
        Avvio.fnSenzaDialoghi(Sub() Avvio.fnClick(f, "btnDdt"))
        Dim v = Avvio.fnForm("frmVDdt")
        ' The list form's buttons sit on its mnu strip, so fnClick is given that strip.
        Avvio.fnSenzaDialoghi(Sub() Avvio.fnClick(Avvio.fnCampo(v, "mnu"), "btnNuovo"))
        Dim m = Avvio.fnForm("frmMDdt")
        Assert.NotNull(m)
        fnTesto(m, "protocollo", protocollo.ToString)
        fnTesto(m, "data", data)
        ' The site id is read before the picker opens, for the sites list that follows the
        ' companies list.
        Dim idSede = fnId("aziende_sedi", idDes)
        ' The destinatario picker opens the companies list, then that company's sites list. Each
        ' dialog is recognized by type name, and any other dialog fails the test.
        Avvio.fnConDialoghi(Sub() fnSfoglia(m, "id_Aziende__Des"),
                            Sub(d)
                                If d.GetType.Name = "frmVAziende" Then
                                    fnFiltra(d, idDes)
                                    Avvio.fnScegli(d, idDes)
                                ElseIf d.GetType.Name = "frmVAziende_Sedi" Then
                                    Avvio.fnScegli(d, idSede)
                                Else
                                    Avvio.fnInatteso(d)
                                End If
                            End Sub)
        ' For the vettore only the companies list is expected, and no sites list follows.
        Avvio.fnConDialoghi(Sub() fnSfoglia(m, "id_Aziende__Tra"),
                            Sub(d)
                                If d.GetType.Name = "frmVAziende" Then
                                    fnFiltra(d, idVet)
                                    Avvio.fnScegli(d, idVet)
                                Else
                                    Avvio.fnInatteso(d)
                                End If
                            End Sub)
        If facoltativi Then fnTesto(m, "luogoCompilazione", "Padova")
        ' dataCompilazione is always filled. Only the three texts guarded by facoltativi can be
        ' left empty.
        fnTesto(m, "dataCompilazione", data)
        If facoltativi Then fnTesto(m, "mezzoTarga", "AB123CD")
        fnScelta(m, "ls_trasportoACuraDi", "vettore")
        fnScelta(m, "ls_causaleTrasporto", "vendita")
        If facoltativi Then fnTesto(m, "note", "consegna al mattino")
        ' Each element of articoli is {articolo, unità di misura, quantità}.
        For Each a In articoli
            fnArticolo(m, a(0), a(1), a(2))
        Next
        ' The form is returned unsaved, so each caller decides when to call fnSalva and checks the
        ' result.
        Return m
    End Function

    ''' <summary>Salva; the message the client shows (refused save) is confirmed and returned, "" if none.</summary>
    Private Shared Function fnSalva(m As Form) As String
        ' Every dialog the save opens has its text appended, with no separator, and is then
        ' closed. An empty result means the save opened no dialog.
        Dim messaggio As String = ""
        Avvio.fnConDialoghi(Sub() Avvio.fnClick(m, "bttSalva"),
                            Sub(d)
                                messaggio &= Avvio.fnTestoDialogo(d)
                                d.Close()
                            End Sub)
        Return messaggio
    End Function

    Private Shared Function fnErrore(m As Form, nome As String) As nsControls.clsErrore
        ' The error the form set on that field, read through the field's iCtlAssociato interface.
        ' Callers check its descr.
        Return DirectCast(Avvio.fnCampo(m, nome), nsControls.iCtlAssociato).getErr
    End Function

    ''' <summary>
    ''' The second quantity uses a decimal comma, so the saved value checks how typed decimals are
    ''' read.
    ''' </summary>
    Private Shared ReadOnly dueArticoli As String()() = {({"bancali", "pz", "12"}), ({"cartone", "kg", "250,5"})}

    <Fact>
    Public Sub Ddt_TwoArticoliSavedAndReopened()
        Dim f = Avvio.fnAvvia(c, "Amministratore", "admin")
        Dim n = caso.Next(100000, 900000)
        ' The destinatario's site is not the registered office, while the vettore's is.
        Dim idDes = fnAzienda("Cliente Ddt " & n, "01234567890", False, "Via Roma", "Padova")
        Dim idVet = fnAzienda("Vettore Ddt " & n, "09876543210", True, "Via Po", "Vicenza")
        Dim m = fnNuovoDdt(f, n, "15/03/2024", idDes, idVet, dueArticoli)
        Assert.Equal("", fnSalva(m))
        ' After a save that opens no dialog, the form is expected to be hidden.
        Assert.False(m.Visible)
        Dim dr As DataRow = db.fnExeDR("select * from ddt where protocollo = " & n)
        ' The typed "15/03/2024" must be read day first.
        Assert.Equal(New Date(2024, 3, 15), CDate(dr("data")))
        Assert.Equal(idDes, CLng(dr("id_Aziende__Des")))
        ' The destinatario's name, address and VAT number are copied into the ddt row itself, not
        ' only its id.
        Assert.Equal("Cliente Ddt " & n, dr("desRagioneSociale"))
        Assert.Equal("Via Roma", dr("desIndirizzo"))
        Assert.Equal("01234567890", dr("desPartitaIva"))
        Assert.Equal(idVet, CLng(dr("id_Aziende__Tra")))
        Assert.Equal("Vicenza", dr("traComune"))
        Assert.Equal("AB123CD", dr("mezzoTarga"))
        Assert.Equal(20, CInt(dr("ls_trasportoACuraDi")))
        Assert.Equal(0, CInt(dr("ls_causaleTrasporto")))
        ' Ordering by nRiga checks that the rows keep the order they were typed in.
        Dim art As DataTable = db.fnExeDT("select * from ddt_articoli where id_Padre = " & CLng(dr("id")) & " order by nRiga")
        Assert.Equal(2, art.Rows.Count)
        Assert.Equal("bancali", art.Rows(0)("articolo"))
        Assert.Equal(12D, CDec(art.Rows(0)("quantita")))
        Assert.Equal("kg", art.Rows(1)("unitaMisura"))
        Assert.Equal(250.5D, CDec(art.Rows(1)("quantita")))

        ' reopened from the list (Modifica on the selected row): the form shows what was saved
        Dim v = Avvio.fnForm("frmVDdt")
        ' the count label follows the list, the new DDT included
        Dim lista As DataGridView = DirectCast(Avvio.fnCampo(v, "dgv"), nsControls.clsGriglia).ndGriglia
        ' The count label must equal the rows of the list's grid, including the DDT just saved.
        Assert.Equal(lista.Rows.Count.ToString, DirectCast(Avvio.fnCampo(v, "lblNOperazioni"), Object).Text)
        Avvio.fnSeleziona(v, CLng(dr("id")))
        Avvio.fnSenzaDialoghi(Sub() Avvio.fnClick(Avvio.fnCampo(v, "mnu"), "btnModifica"))
        Dim m2 = Avvio.fnForm("frmMDdt")
        ' A different form instance, so the values below come from reading the DDT back, not from
        ' the first form.
        Assert.NotSame(m, m2)
        Assert.Equal(n.ToString, DirectCast(Avvio.fnCampo(m2, "protocollo"), Control).Text)
        Assert.Equal("15/03/2024", DirectCast(Avvio.fnCampo(m2, "data"), Control).Text)
        Assert.Equal("Cliente Ddt " & n, DirectCast(Avvio.fnCampo(m2, "id_Aziende__Des"), Control).Text)
        Assert.Equal("Vettore Ddt " & n, DirectCast(Avvio.fnCampo(m2, "traRagioneSociale"), Control).Text)
        Dim g As DataGridView = Avvio.fnCampo(m2, "ddt_articoli")
        Assert.Equal("bancali", g.Rows(0).Cells("articolo").Value)
        Assert.Equal("cartone", g.Rows(1).Cells("articolo").Value)
        Assert.Equal("kg", g.Rows(1).Cells("unitaMisura").Value)
        ' Annulla must close the form without any confirmation dialog.
        Avvio.fnSenzaDialoghi(Sub() Avvio.fnClick(m2, "bttAnnulla"))
        Assert.False(m2.Visible)
    End Sub

    <Fact>
    Public Sub Ddt_CapPicker_FillsTheAddressOfTheDestinatarioAndOfTheVettore()
        Dim f = Avvio.fnAvvia(c, "Amministratore", "admin")
        Dim n = caso.Next(100000, 900000)
        Dim idDes = fnAzienda("Cliente Cap " & n, "01234567890", False, "Via Roma", "Padova")
        Dim idVet = fnAzienda("Vettore Cap " & n, "09876543210", True, "Via Po", "Vicenza")
        Dim m = fnNuovoDdt(f, n, "15/03/2024", idDes, idVet, dueArticoli)
        ' Milano's id comes from the comuni table of the client's local database.
        Dim idMilano = CLng(app.mdb.fnExeScalar("select id from comuni where comune = 'Milano'"))
        ' entering a company field shows its address tab
        Dim schede As TabControl = Avvio.fnCampo(m, "tabIndirizzi")
        ' Focus returns True only when the control takes focus, which needs the form to be active.
        m.Activate()
        Assert.True(DirectCast(Avvio.fnCampo(m, "id_Aziende__Tra"), Control).Controls.OfType(Of TextBox).First.Focus())
        Application.DoEvents()
        Assert.Equal("trasportatore", schede.SelectedTab.Name)
        Assert.True(DirectCast(Avvio.fnCampo(m, "id_Aziende__Des"), Control).Controls.OfType(Of TextBox).First.Focus())
        Application.DoEvents()
        Assert.Equal("destinatario", schede.SelectedTab.Name)
        ' Field names are built from the part's prefix, for example desCAP and traCAP.
        For Each parte In {"des", "tra"}
            ' the address tab of that part, then the CAP search button
            DirectCast(Avvio.fnCampo(m, "tabIndirizzi"), TabControl).SelectTab(If(parte = "des", "destinatario", "trasportatore"))
            Dim scelto = False
            Avvio.fnConDialoghi(Sub() fnSfoglia(m, parte & "CAP"),
                                Sub(d)
                                    ' fnInatteso throws, so fnScegli is reached only in the comuni
                                    ' list.
                                    If d.GetType.Name <> "frmVComuni" Then Avvio.fnInatteso(d)
                                    Avvio.fnScegli(d, idMilano)
                                    scelto = True
                                End Sub)
            ' scelto shows that the comuni list actually opened and a row was chosen.
            Assert.True(scelto)
            ' The CAP, comune and provincia fields are expected to come from the chosen Milano
            ' row.
            Assert.Equal("20121", DirectCast(Avvio.fnCampo(m, parte & "CAP"), Control).Text)
            Assert.Equal("Milano", DirectCast(Avvio.fnCampo(m, parte & "Comune"), Control).Text)
            Assert.Equal("MI", DirectCast(Avvio.fnCampo(m, parte & "Provincia"), Control).Text)
        Next
        Assert.Equal("", fnSalva(m))
        Dim dr As DataRow = db.fnExeDR("select * from ddt where protocollo = " & n)
        ' The picked values replace the sites' addresses at save: the destinatario's comune was
        ' Padova.
        Assert.Equal("Milano", dr("desComune"))
        Assert.Equal("20121", dr("traCAP"))
    End Sub

    <Fact>
    Public Sub Ddt_ProtocolloRepeatedInTheYearRefusedOnThatField_AcceptedInAnotherYear()
        Dim f = Avvio.fnAvvia(c, "Amministratore", "admin")
        Dim n = caso.Next(100000, 900000)
        Dim idDes = fnAzienda("Cliente Prot " & n, "01234567890", False, "Via Roma", "Padova")
        Dim idVet = fnAzienda("Vettore Prot " & n, "09876543210", True, "Via Po", "Vicenza")
        ' The first DDT with protocollo n, dated January 2024, is saved.
        Assert.Equal("", fnSalva(fnNuovoDdt(f, n, "10/01/2024", idDes, idVet, dueArticoli)))

        ' The same protocollo later in the same year is refused.
        Dim m = fnNuovoDdt(f, n, "20/11/2024", idDes, idVet, dueArticoli)
        Assert.Contains("Impossibile salvare", fnSalva(m))
        ' A refused save leaves the form open, with the error on the protocollo field.
        Assert.True(m.Visible)
        Assert.Equal("Protocollo già utilizzato", fnErrore(m, "protocollo").descr)
        ' Nothing of the refused DDT reached the database.
        Assert.Equal(1, CInt(db.fnExeScalar("select count(*) from ddt where protocollo = " & n)))

        ' the same form, the date moved to another year: saved
        fnTesto(m, "data", "05/02/2025")
        Assert.Equal("", fnSalva(m))
        Assert.False(m.Visible)
        ' Protocollo n is accepted again once the date falls in 2025, so the check is per year of
        ' data.
        Assert.Equal(1, CInt(db.fnExeScalar("select count(*) from ddt where protocollo = " & n & " and year(data) = 2025")))
    End Sub

    <Fact>
    Public Sub Ddt_ZeroQuantitaRefused()
        Dim f = Avvio.fnAvvia(c, "Amministratore", "admin")
        Dim n = caso.Next(100000, 900000)
        Dim idDes = fnAzienda("Cliente Zero " & n, "01234567890", False, "Via Roma", "Padova")
        Dim idVet = fnAzienda("Vettore Zero " & n, "09876543210", True, "Via Po", "Vicenza")
        ' Only the second row has a zero quantity.
        Dim m = fnNuovoDdt(f, n, "10/01/2024", idDes, idVet, {({"bancali", "pz", "3"}), ({"cartone", "kg", "0"})})
        Assert.Contains("Impossibile salvare", fnSalva(m))
        Assert.True(m.Visible)
        Dim g As DataGridView = Avvio.fnCampo(m, "ddt_articoli")
        ' The error is set only on the offending cell, and the valid row stays clear.
        Assert.Equal("", g.Rows(0).Cells("quantita").ErrorText)
        Assert.Equal("Il valore deve essere maggiore di zero", g.Rows(1).Cells("quantita").ErrorText)
        ' A refused row keeps the whole DDT from being saved, header included.
        Assert.Equal(0, CInt(db.fnExeScalar("select count(*) from ddt where protocollo = " & n)))

        ' The same form, corrected, saves both rows.
        g.Rows(1).Cells("quantita").Value = "4"
        Assert.Equal("", fnSalva(m))
        Assert.Equal(2, CInt(db.fnExeScalar("select count(*) from ddt_articoli a join ddt d on d.id = a.id_Padre where d.protocollo = " & n)))
    End Sub

    <Fact>
    Public Sub Ddt_Stampa_WithTheOptionalTextsLeftEmpty_ThePrintedDdtHoldsTheDestinatarioAndTheArticoli()
        Dim f = Avvio.fnAvvia(c, "Amministratore", "admin")
        Dim n = caso.Next(100000, 900000)
        Dim idDes = fnAzienda("Cliente Stampa " & n, "01234567890", False, "Via Roma", "Padova")
        Dim idVet = fnAzienda("Vettore Stampa " & n, "09876543210", True, "Via Po", "Vicenza")
        Assert.Equal("", fnSalva(fnNuovoDdt(f, n, "15/03/2024", idDes, idVet, dueArticoli, facoltativi:=False)))
        Dim id = CLng(db.fnExeScalar("select id from ddt where protocollo = " & n))
        ' The empty targa is stored as NULL, not as an empty string.
        Assert.True(IsDBNull(db.fnExeScalar("select mezzoTarga from ddt where id = " & id)))

        Dim cartella = IO.Path.Combine(IO.Path.GetTempPath(), "stampeDdt" & n)
        ' The print is expected to be written into this folder, one per run through n. The
        ' variable is cleared even when Stampa fails, so later tests are not affected.
        Environment.SetEnvironmentVariable("OFFICE_STAMPE", cartella)
        Try
            Dim v = Avvio.fnForm("frmVDdt")
            Avvio.fnSeleziona(v, id)
            Avvio.fnSenzaDialoghi(Sub() Avvio.fnClick(Avvio.fnCampo(v, "mnu"), "btnStampa"))
        Finally
            Environment.SetEnvironmentVariable("OFFICE_STAMPE", Nothing)
        End Try
        Dim stampe = IO.Directory.GetFiles(cartella)
        Assert.Single(stampe)
        Dim testo = IO.File.ReadAllText(stampe(0))
        ' The folder is removed before the assertions, so a failing assertion leaves no files
        ' behind.
        IO.Directory.Delete(cartella, True)
        Assert.Contains("#protect wdAllowOnlyComments", testo)
        ' each text box of the template: its alternative text, then the text put in it (lines split by Chr(11))
        Dim a = Chr(11)
        ' The street and nCivico are joined as "Via Roma, 7", and CAP, comune and provincia form
        ' the next line. fnAzienda set the fiscal code and the VAT number to the same value.
        Assert.Contains("#shape Destinatario: $des$" & vbLf & "Cliente Stampa " & n & a & "Via Roma, 7" & a & "35100 Padova (PD)" & a &
                        "Cod.fisc. 01234567890" & a & "Part. IVA 01234567890" & vbLf, testo)
        ' the quantities as the program writes them (the number format of the machine)
        Assert.Contains("$beni$" & vbLf & "bancali" & vbTab & "pz" & vbTab & "12" & a & "cartone" & vbTab & "kg" & vbTab & 250.5D.ToString("#,0.####") & vbLf, testo)
        Assert.Contains("$data$" & vbLf & "15/03/2024" & vbLf, testo)
        Assert.Contains("$compilazione$" & vbLf & "15/03/2024" & vbLf, testo)
        ' The empty targa puts no text before #end.
        Assert.Contains("$mezzoTarga$" & vbLf & "#end", testo)
        ' "vettore" chosen in ls_trasportoACuraDi marks this box with X.
        Assert.Contains("$trasVet$" & vbLf & "X" & vbLf, testo)
        ' Chr(11) starts the vettore's next line.
        Assert.Contains("$vet$" & vbLf & "Vettore Stampa " & n & a, testo)
    End Sub

    <Fact>
    Public Sub Ddt_Duplica_CopiesWithTheArticoli_Elimina_RemovesIt()
        Dim f = Avvio.fnAvvia(c, "Amministratore", "admin")
        Dim n = caso.Next(100000, 900000)
        Dim idDes = fnAzienda("Cliente Dup " & n, "01234567890", False, "Via Roma", "Padova")
        Dim idVet = fnAzienda("Vettore Dup " & n, "09876543210", True, "Via Po", "Vicenza")
        Assert.Equal("", fnSalva(fnNuovoDdt(f, n, "15/03/2024", idDes, idVet, dueArticoli)))
        Dim id = CLng(db.fnExeScalar("select id from ddt where protocollo = " & n))

        Dim v = Avvio.fnForm("frmVDdt")
        Avvio.fnSeleziona(v, id)
        ' Duplica opens the edit form filled from the selected DDT. The test saves it itself.
        Avvio.fnSenzaDialoghi(Sub() Avvio.fnClick(Avvio.fnCampo(v, "mnu"), "btnDuplica"))
        Dim m = Avvio.fnForm("frmMDdt")
        Assert.Equal("Cliente Dup " & n, DirectCast(Avvio.fnCampo(m, "desRagioneSociale"), Control).Text)
        ' The copy gets protocollo n+1 because the same protocollo in the same year is refused.
        fnTesto(m, "protocollo", (n + 1).ToString)
        Assert.Equal("", fnSalva(m))
        Dim idCopia = CLng(db.fnExeScalar("select id from ddt where protocollo = " & n + 1))
        Assert.NotEqual(id, idCopia)
        ' The copy owns its two articoli rows, and the original's rows are left as they were.
        Assert.Equal(2, CInt(db.fnExeScalar("select count(*) from ddt_articoli where id_Padre = " & idCopia)))
        Assert.Equal(2, CInt(db.fnExeScalar("select count(*) from ddt_articoli where id_Padre = " & id)))

        Avvio.fnSeleziona(v, idCopia)
        ' Elimina is expected to open no dialog.
        Avvio.fnSenzaDialoghi(Sub() Avvio.fnClick(Avvio.fnCampo(v, "mnu"), "btnElimina"))
        Assert.Equal(0, CInt(db.fnExeScalar("select count(*) from ddt where id = " & idCopia)))
        ' Deleting a DDT also removes its articoli rows, and the original DDT stays.
        Assert.Equal(0, CInt(db.fnExeScalar("select count(*) from ddt_articoli where id_Padre = " & idCopia)))
        Assert.Equal(1, CInt(db.fnExeScalar("select count(*) from ddt where id = " & id)))
    End Sub
End Class
