Imports System.IO
Imports nsRifiutiP
Imports Xunit
Imports nsClient.modAvvio

''' <summary>
''' The carico/scarico register (frmAvvio, Carico/Scarico) as a user works it, behind the expiry check, on
''' the real server: Nuovo through the chooser, Salva and the server's rules, Modifica, Elimina, Duplica, Stampa
''' formulario.
''' </summary>
<Collection("client")>
Public Class CaricoScaricoTests
    ''' <summary>
    ''' The fixture holds the main window (avvio), the print folder (stampe) and fnCodiceCliente,
    ''' which the helpers and tests use.
    ''' </summary>
    Private c As RegistroFixture
    Public Sub New(c As RegistroFixture)
        Me.c = c
    End Sub

    ''' <summary>Gives the operation a register number, as the register print does (the next of its year).</summary>
    Private Sub fnNumera(id As Long)
        ' The number is one more than this year's highest, found by year of dataRegistrazione. If
        ' the highest this year is 41 the row gets 42; with none, coalesce gives 0 and the row
        ' gets 1.
        db.fnExeNonQuery("update formulari set nRegistrazione = (select coalesce(max(nRegistrazione), 0) + 1 from formulari where year(dataRegistrazione) = " & Now.Year & ") where id = " & id)
    End Sub

    <Fact>
    Public Sub Nuovo_CaricoAndGiacenzaFromTheChooser_SavedAsTipoRecord1And0()
        ' Each test uses a CER of its own, and fnPulisci in Finally deletes everything saved under
        ' it.
        Dim cer = fnCer()
        Try
            Dim id = fnCarico(c, cer, "1500")
            ' A plain carico from the chooser is stored as tipoRecord 1, and a giacenza as 0.
            Assert.Equal(1, CInt(db.fnExeScalar("select tipoRecord from formulari where id = " & id)))
            Dim m = fnNuovoCarico(c, "btnGiacenza", cer, "300")
            Assert.Equal("Riporto Giacenza", fnCtl(Of Control)(m, "annotazioni").Text)
            ' the CER from its list fills code and description
            Dim idCer As Long = app.mdb.fnExeScalar("select id from cer where cer = '150101'")
            fnConDialoghi(Sub() fnSfoglia(m, "cer"), Function(f) TypeOf f Is frmVCER AndAlso fnScegli(f, idCer))
            Assert.Equal("150101", fnCtl(Of Control)(m, "cer").Text)
            Assert.Equal("imballaggi in carta e cartone", fnCtl(Of Control)(m, "descrizioneCer").Text)
            ' The test's own CER is typed back after the pick, so fnPulisci finds the saved row.
            fnDigita(m, "cer", cer)
            fnSalva(m)
            Assert.Empty(messaggi)
            Assert.Equal(0, CInt(db.fnExeScalar("select tipoRecord from formulari where id = " & m.s.dati.id)))
        Finally
            fnPulisci(cer)
        End Try
    End Sub

    <Fact>
    Public Sub Nuovo_Scarico_FutureDateRefusedOnThatField_TodaySavedWithTheDestinatario()
        Dim cer = fnCer()
        Try
            fnCarico(c, cer, "1000")
            Dim m = fnNuovoScarico(c, cer, "250")
            ' the live giacenza: the carico of the CER less this scarico
            Assert.Equal((750).ToString("#,0.####") & " Kg", fnCtl(Of Label)(m, "lblGiacenza").Text)
            ' the trasportatore from its list: its sede legale fills the address; then a CAP from the comuni list
            Dim tra = "Trasportatore " & RO.fnNewId()
            Dim idTra = fnAzienda(tra)
            fnConDialoghi(Sub() fnSfoglia(m, "id_Aziende__Tra"),
                          Function(f) TypeOf f Is frmVAziende AndAlso fnPoi(f, Sub() fnDigita(f, "fltRagioneSociale", tra)) AndAlso fnScegli(f, idTra))
            Assert.Equal(tra, fnCtl(Of Control)(m, "traRagioneSociale").Text)
            Assert.Equal("Padova", fnCtl(Of Control)(m, "traComune").Text)
            ' The trasportatore tab is selected before traCAP is browsed.
            fnCtl(Of TabControl)(m, "tabIndirizzi").SelectTab("trasportatore")
            Dim idComune As Long = app.mdb.fnExeScalar("select id from comuni where comune = 'Milano'")
            ' Picking a comune replaces the trasportatore's city and CAP; the saved row shows
            ' Milano's 20121 in place of the sede's 35100.
            fnConDialoghi(Sub() fnSfoglia(m, "traCAP"), Function(f) TypeOf f Is frmVComuni AndAlso fnScegli(f, idComune))
            Assert.Equal("Milano", fnCtl(Of Control)(m, "traComune").Text)

            fnDigita(m, "dataRegistrazione", Now.Date.AddDays(1).ToString("dd/MM/yyyy"))
            fnSalva(m)
            ' Tomorrow's date gives one message, which names the field, and that field keeps the
            ' error "data non valida".
            Assert.Contains("dataRegistrazione", Assert.Single(messaggi))
            Assert.Equal("data non valida", m.s.lstICtlAssociatoSingoloCampo("dataRegistrazione").getErr.descr)

            fnDigita(m, "dataRegistrazione", Now.Date.ToString("dd/MM/yyyy"))
            fnSalva(m)
            Assert.Empty(messaggi)
            Dim r = db.fnExeDR("select * from formulari where id = " & m.s.dati.id)
            ' A scarico is stored as tipoRecord 2, with the destinatario's comune taken from the
            ' sede that fnAzienda created.
            Assert.Equal(2, CInt(r("tipoRecord")))
            Assert.StartsWith("Destinatario ", CStr(r("desRagioneSociale")))
            Assert.Equal("Padova", r("desComune"))
            Assert.Equal(tra, r("traRagioneSociale"))
            Assert.Equal("20121", r("traCAP"))
            Assert.Equal(250D, CDec(r("quantitaKg")))
        Finally
            fnPulisci(cer)
        End Try
    End Sub

    <Fact>
    Public Sub Nuovo_ScaricoMaterialeDiScarico_OpensTheDdt()
        Dim v = fnRegistro(c)
        Dim ddt As frmMDdt = Nothing
        ' One handler for each dialog in turn: the chooser's Scarico, then Materiale di scarico,
        ' then the DDT form, which is kept and cancelled.
        fnConDialoghi(Sub() fnVoce(v, "btnNuovo").PerformClick(),
                      Function(f) TypeOf f Is frmScegliCaricoScarico AndAlso fnClicca(f, "btnScarico"),
                      Function(f) TypeOf f Is frmScegliRifiutoMateriale AndAlso fnClicca(f, "btnMaterialeScarico"),
                      Function(f) TypeOf f Is frmMDdt AndAlso fnPoi(f, Sub()
                                                                            ddt = f
                                                                            fnVoce(f, "bttAnnulla").PerformClick()
                                                                        End Sub))
        Assert.NotNull(ddt)
        Assert.Equal("ddt", ddt.s.dati.nomeTabella)
    End Sub

    <Fact>
    Public Sub Modifica_OpensTheFormOfTheRowsType()
        Dim cer = fnCer()
        Try
            Dim idC = fnCarico(c, cer, "500")
            Dim idS = fnScarico(c, cer, "100")
            ' Each pair holds a saved id and the edit form that Modifica must open for its kind of
            ' row.
            For Each caso In {Tuple.Create(idC, GetType(frmMCarico)), Tuple.Create(idS, GetType(frmMScarico))}
                Dim v = fnSelezionaInRegistro(c, caso.Item1)
                fnVoce(v, "btnModifica").PerformClick()
                ' The most recently opened edit form is the one that Modifica just opened.
                Dim m = Application.OpenForms.OfType(Of nsClient.frmModelloMod).Last
                Assert.IsType(caso.Item2, m)
                Assert.Equal(caso.Item1, m.s.dati.id)
                ' Each form is closed before the next case, so Last finds the new one.
                m.fnChiudiForm()
            Next
        Finally
            fnPulisci(cer)
        End Try
    End Sub

    <Fact>
    Public Sub Elimina_RefusedOnceTheOperationHasARegisterNumber()
        Dim cer = fnCer()
        Try
            Dim id = fnCarico(c, cer, "500")
            ' Once the carico has a register number, Elimina must be refused.
            fnNumera(id)
            Dim v = fnSelezionaInRegistro(c, id)
            fnConDialoghi(Sub() fnVoce(v, "btnElimina").PerformClick())
            Assert.Contains("già stato stampato", Assert.Single(messaggi))
            ' After the refusal the row is still in the table.
            Assert.Equal(1, CInt(db.fnExeScalar("select count(*) from formulari where id = " & id)))

            ' A second carico with no number is deleted with no message.
            Dim id2 = fnCarico(c, cer, "200")
            v = fnSelezionaInRegistro(c, id2)
            fnConDialoghi(Sub() fnVoce(v, "btnElimina").PerformClick())
            Assert.Empty(messaggi)
            Assert.Equal(0, CInt(db.fnExeScalar("select count(*) from formulari where id = " & id2)))
        Finally
            fnPulisci(cer)
        End Try
    End Sub

    <Fact>
    Public Sub Duplica_ScaricoCopyHasNoNumberAndTodaysDates()
        Dim cer = fnCer()
        Try
            Dim id = fnScarico(c, cer, "120")
            fnNumera(id)
            ' Both the number and stringaCarico are set on the original, so the test can show that
            ' the copy drops them.
            db.fnExeNonQuery("update formulari set stringaCarico = '7' where id = " & id)
            Dim v = fnSelezionaInRegistro(c, id)
            fnVoce(v, "btnDuplica").PerformClick()
            Dim m = fnUltimo(Of frmMScarico)()
            Assert.NotEqual(id, m.s.dati.id)
            Assert.Equal("", fnCtl(Of Control)(m, "nRegistrazione").Text)
            ' The copy keeps the quantity but takes today's date for both the registration and the
            ' formulario.
            Assert.Equal(Now.Date, CDate(m.s.dati("dataRegistrazione")))
            Assert.Equal(Now.Date, CDate(m.s.dati("dataFormulario")))
            Assert.Equal(120D, CDec(m.s.dati("quantitaKg")))
            ' The copy gets a FIR number of its own, because a repeated one is refused on save.
            fnDigita(m, "nFormulario", "FIR" & m.s.dati.id)
            fnSalva(m)
            Assert.Empty(messaggi)
            Dim r = db.fnExeDR("select * from formulari where id = " & m.s.dati.id)
            Assert.True(IsDBNull(r("nRegistrazione")))
            Assert.Equal("", r("stringaCarico"))
            Assert.Equal(2, CInt(r("tipoRecord")))
        Finally
            fnPulisci(cer)
        End Try
    End Sub

    <Fact>
    Public Sub StampaFormulario_TheOutputHoldsTheFirNumberCerAndQuantity()
        Dim cer = fnCer()
        Try
            Dim m = fnNuovoScarico(c, cer, "1250,5")
            Dim fir = "FIR" & m.s.dati.id
            fnSalva(m)
            Dim v = fnSelezionaInRegistro(c, m.s.dati.id)
            ' fnStampe returns only the files that appeared in the print folder while Stampa ran,
            ' and there must be exactly one.
            Dim stampe = fnStampe(c, Sub() fnConDialoghi(Sub() fnVoce(v, "btnStampa").PerformClick()))
            Assert.Empty(messaggi)
            Dim testo = File.ReadAllText(Assert.Single(stampe))
            Assert.StartsWith("#protect", testo)
            Assert.Equal(fir, fnRiquadro(testo, "$nFormulario$"))
            Assert.Equal(cer, fnRiquadro(testo, "$CER$"))
            ' "1250,5" was typed in the form, and the printed value must equal 1250.5 in this
            ' number format.
            Assert.Equal((1250.5D).ToString("#,0.######"), fnRiquadro(testo, "$quantitaKg$"))
            Assert.Equal("R13", fnRiquadro(testo, "$codAttivitaDest$"))
            ' The rec box must hold the mark X.
            Assert.Equal("X", fnRiquadro(testo, "$rec$"))
            Assert.StartsWith("Destinatario ", fnRiquadro(testo, "$desRagioneSociale$"))
        Finally
            fnPulisci(cer)
        End Try
    End Sub

    ''' <summary>The text of the printed document's text box whose alternative text holds chiave.</summary>
    Private Shared Function fnRiquadro(testo As String, chiave As String) As String
        ' Splits the output on LF. The first "#shape " line that contains the key starts the box,
        ' and its lines run up to "#end". If no line matches, FindIndex gives -1, Skip(0) starts
        ' from the first line, and the text up to the first "#end" is returned.
        Dim righe = testo.Split({vbLf}, StringSplitOptions.None).ToList
        Dim i = righe.FindIndex(Function(r) r.StartsWith("#shape ") AndAlso r.Contains(chiave))
        Return String.Join(vbLf, righe.Skip(i + 1).TakeWhile(Function(r) r <> "#end"))
    End Function

    <Fact>
    Public Sub Salva_ScaricoRules_DataFormulario_UniqueFir_PesoDaVerificare_NotBeforeThePrintedOnes()
        Dim cer = fnCer()
        Try
            Dim primo = fnNuovoScarico(c, cer, "100")
            Dim fir = "FIR" & primo.s.dati.id
            fnSalva(primo)
            Dim m = fnNuovoScarico(c, cer, "50")
            ' A repeated FIR, a formulario dated tomorrow and a verified weight without
            ' pesoDaVerificare: each of these three fields must carry an esterno error.
            fnDigita(m, "nFormulario", fir)
            fnDigita(m, "dataFormulario", Now.Date.AddDays(1).ToString("dd/MM/yyyy"))
            fnDigita(m, "quantitaKgVerificato", "48")
            fnSalva(m)
            For Each campo In {"nFormulario", "dataFormulario", "quantitaKgVerificato"}
                Assert.Equal(nsControls.enTipoErrore.esterno, m.s.lstICtlAssociatoSingoloCampo(campo).getErr.tipo)
            Next
            ' The refused save wrote no row, so fnExeDR finds nothing for the form's id.
            Assert.True(IsNothing(db.fnExeDR("select id from formulari where id = " & m.s.dati.id)))

            fnDigita(m, "nFormulario", fir & "B")
            fnDigita(m, "dataFormulario", Now.Date.ToString("dd/MM/yyyy"))
            ' With pesoDaVerificare set, the verified 48 kg is accepted and saved.
            fnDigita(m, "pesoDaVerificare", "True")
            ' a date before the last printed operation
            Dim ultima As Object = db.fnExeScalar("select max(dataRegistrazione) from formulari where nRegistrazione is not null")
            ' This step runs only if some operation already has a register number; both dates are
            ' set to the day before the latest such operation.
            If Not IsDBNull(ultima) Then
                fnDigita(m, "dataRegistrazione", CDate(ultima).AddDays(-1).ToString("dd/MM/yyyy"))
                fnDigita(m, "dataFormulario", CDate(ultima).AddDays(-1).ToString("dd/MM/yyyy"))
                fnSalva(m)
                Assert.Contains("minore di operazioni già stampate", Assert.Single(messaggi))
                ' Only dataRegistrazione goes back to today, so the last save keeps dataFormulario
                ' one day before the latest numbered operation.
                fnDigita(m, "dataRegistrazione", Now.Date.ToString("dd/MM/yyyy"))
            End If
            fnSalva(m)
            Assert.Empty(messaggi)
            Assert.Equal(48D, CDec(db.fnExeScalar("select quantitaKgVerificato from formulari where id = " & m.s.dati.id)))
        Finally
            fnPulisci(cer)
        End Try
    End Sub

    <Fact>
    Public Sub Salva_WithoutTheCustomersCode_ReportsTheLicence()
        Dim cer = fnCer()
        Dim m = fnNuovoCarico(c, "btnCarico", cer, "10")
        ' The customer's code is turned off only around the first save and turned back on in
        ' Finally, so the second save and later tests have it.
        c.fnCodiceCliente(False)
        Try
            fnSalva(m)
        Finally
            c.fnCodiceCliente(True)
        End Try
        Assert.Contains("codice cliente", Assert.Single(messaggi))
        ' The refused save wrote nothing under this CER, counted with the parameterised query.
        Assert.Equal(0, CInt(fnValore("select count(*) from formulari where cer = @cer", cer)))
        fnSalva(m)
        Assert.Empty(messaggi)
        ' Here the cleanup runs only when every assertion has passed, since it is not in a Finally
        ' block.
        fnPulisci(cer)
    End Sub
End Class
