Imports Xunit

''' <summary>The pickers from db.mdb and from the aziende: each returns the picked row to the field that opened it.</summary>
<Collection("client")>
Public Class PickersTests
    Private c As ClientFixture
    Public Sub New(c As ClientFixture)
        Me.c = c
    End Sub

    ''' <summary>An azienda with a sede legale in Milano and a sede in Torino, saved through the server.</summary>
    Private Function fnAzienda(rs As String) As Long
        ' The azienda is built and saved through the server's record calls, not the UI.
        ' fnNewRecord gives a record whose aziende_sedi child table gets two rows. fnSaveRecord
        ' must report salvato, otherwise the test stops here.
        Dim RO = nsClient.modAvvio.RO
        Dim az = RO.fnNewRecord("aziende", True, New Dictionary(Of String, Object)).dati
        az("ragioneSociale") = rs
        az("codiceFiscale") = "11122233344"
        az("destinatario") = True
        For Each s In {({"20121", "Milano", "MI", "Via Manzoni"}), ({"10121", "Torino", "TO", "Via Po"})}
            Dim r = az.lstTabelleMolti("aziende_sedi").newRow()
            ' sedeLegale takes the result of s(1) = "Milano", so only the Milano sede is ticked.
            r("sedeLegale") = s(1) = "Milano"
            r("CAP") = s(0)
            r("comune") = s(1)
            r("provincia") = s(2)
            r("indirizzo") = s(3)
        Next
        Assert.Equal(nsServer.clsRemObjectB.enEsitoSalvataggio.salvato, RO.fnSaveRecord(az, az, Nothing).esitoSalvataggio)
        Return az.id
    End Function

    Private Function fnScarico(f As Form) As nsRifiutiP.frmMScarico
        ' as the carico/scarico list opens it for a new scarico
        Dim par As New Dictionary(Of String, Object)(New ns.ndGen.clsCaseInsensitiveEqualityComparer) From {{"tipoRecord", 2}}
        ' A new scarico edit form is opened with tipoRecord 2 in a case-insensitive parameter
        ' dictionary, and f is passed along.
        Return nsClient.modAvvio.app.frm.fnApriFormMod_Nuovo("formulari", GetType(nsRifiutiP.frmMScarico), par, Nothing, f, False, Nothing)
    End Function

    <Fact>
    Public Sub Pickers_Cer_Comune_AziendaAndItsSede_AttivitaRD_FillTheirFields()
        Dim rs As String = "Impianto Prova " & Now.Ticks Mod 1000000
        Dim f = fnAvvia(c, "Amministratore", "admin")
        Dim idAz As Long = fnAzienda(rs)
        Dim m = fnScarico(f)
        Application.DoEvents()

        ' CER: code and description
        Dim d As New clsDialoghi
        ' Another CER is checked to be listed before 150101 is picked, so the picker shows more
        ' than the code sought.
        d.Passo(Of nsRifiutiP.frmVCER)(Sub(v)
                                           Assert.Contains("080318", fnColonna(v, "cer"))
                                           fnDoppioClick(v, "cer", "150101")
                                       End Sub)
        d.Esegui(Sub() fnSfoglia(m, "CER"))
        Assert.Equal("150101", fnTestoCampo(m, "CER"))
        Assert.Equal("imballaggi in carta e cartone", fnTestoCampo(m, "descrizioneCER"))
        ' The picked code reaches both the text field and the record's data in m.s.dati.
        Assert.Equal("150101", m.s.dati("cer"))

        ' destinatario: the azienda, then one of its sedi; a sede added from the sedi picker is picked
        Dim sediViste As List(Of String) = Nothing
        ' The destinatario chain runs as follows. Picking the azienda opens its sedi picker. Nuovo
        ' there opens frmMAziende, where a nested clsDialoghi adds a Roma sede through the CAP
        ' picker and saves. Back in the sedi picker, three sedi are listed and Roma is picked. The
        ' nested run works because each step starts a fresh timer.
        d = New clsDialoghi
        d.Passo(Of nsRifiutiP.frmVAziende)(Sub(v) fnDoppioClick(v, "ragioneSociale", rs))
        d.Passo(Of nsRifiutiP.frmVAziende_Sedi)(Sub(v)
                                                    sediViste = fnColonna(v, "comune")
                                                    fnMenu(v).btnNuovo.PerformClick()
                                                End Sub)
        d.Passo(Of nsRifiutiP.frmMAziende)(Sub(a)
                                               Dim g = fnCtl(Of DataGridView)(a, "aziende_sedi")
                                               Dim d2 As New clsDialoghi
                                               d2.Passo(Of nsRifiutiP.frmVComuni)(Sub(v) fnDoppioClick(v, "comune", "Roma"))
                                               d2.Esegui(Sub() fnSfogliaCella(g, "cap", g.Rows.Count - 1))
                                               ' Row 2 is the row the picker just filled; rows 0
                                               ' and 1 hold the two sedi saved by fnAzienda.
                                               fnCella(g, "indirizzo", 2, "Via del Corso")
                                               Assert.Empty(fnSalva(a))
                                           End Sub)
        d.Passo(Of nsRifiutiP.frmVAziende_Sedi)(Sub(v)
                                                    Assert.Equal(3, fnColonna(v, "comune").Count)
                                                    fnDoppioClick(v, "comune", "Roma")
                                                End Sub)
        d.Esegui(Sub() fnSfoglia(m, "id_Aziende__Des"))
        ' These are the sedi listed before the Roma one was added, sorted so grid order does not
        ' matter.
        Assert.Equal({"Milano", "Torino"}, sediViste.OrderBy(Function(k) k).ToArray)
        Assert.Equal(idAz, CLng(m.s.dati("id_Aziende__Des")))
        Assert.Equal(rs, fnTestoCampo(m, "desRagioneSociale"))
        ' The des fields come from the sede picked (Roma), not from the sede legale.
        Assert.Equal("Roma", fnTestoCampo(m, "desComune"))
        Assert.Equal("00118", fnTestoCampo(m, "desCAP"))
        Assert.Equal("Via del Corso", fnTestoCampo(m, "desIndirizzo"))

        ' trasportatore: the azienda's sede legale, with no sedi picker
        d = New clsDialoghi
        ' Only one step here: for the trasportatore no sedi picker follows, and the sede legale's
        ' comune, Milano, is filled in.
        d.Passo(Of nsRifiutiP.frmVAziende)(Sub(v) fnDoppioClick(v, "ragioneSociale", rs))
        d.Esegui(Sub() fnSfoglia(m, "id_Aziende__Tra"))
        Assert.Equal("Milano", fnTestoCampo(m, "traComune"))

        ' CAP of the intermediario: the comune picker
        d = New clsDialoghi
        d.Passo(Of nsRifiutiP.frmVComuni)(Sub(v) fnDoppioClick(v, "comune", "Torino"))
        d.Esegui(Sub() fnSfoglia(m, "intCAP"))
        Assert.Equal("10121", fnTestoCampo(m, "intCAP"))
        Assert.Equal("TO", fnTestoCampo(m, "intProvincia"))

        ' activity of the destination plant: the R and D codes only; the code picked goes to the formulario
        Dim cmb = fnCtl(Of nsControls.ndComboBox)(m, "codAttivitaDest").Controls.OfType(Of ComboBox).First
        ' The items of the ComboBox inside the ndComboBox are read with blank items dropped. Every
        ' remaining item must start with R or D.
        Dim voci = cmb.Items.Cast(Of Object).Select(Function(k) k.ToString).Where(Function(k) k <> "").ToList
        Assert.NotEmpty(voci)
        Assert.True(voci.All(Function(k) k.StartsWith("R") OrElse k.StartsWith("D")))
        ' The index into voci is shifted by one because the blank item was dropped. For example,
        ' if the items are "", "D1", "R13", then voci is D1, R13, IndexOf("R13") is 1, and
        ' SelectedIndex 2 selects R13.
        cmb.SelectedIndex = voci.IndexOf("R13") + 1
        Application.DoEvents()
        ' Choosing an item writes the code into the record's data.
        Assert.Equal("R13", m.s.dati("codAttivitaDest"))

        ' The scarico is closed unsaved through fnChiudiForm, and DoEvents lets the close run.
        m.fnChiudiForm()
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub Pickers_CerOfACarico()
        Dim f = fnAvvia(c, "Amministratore", "admin")
        Dim par As New Dictionary(Of String, Object)(New ns.ndGen.clsCaseInsensitiveEqualityComparer) From {{"tipoRecord", 1}}
        ' A carico is opened the same way as the scarico, but with tipoRecord 1 and frmMCarico.
        Dim m = nsClient.modAvvio.app.frm.fnApriFormMod_Nuovo("formulari", GetType(nsRifiutiP.frmMCarico), par, Nothing, f, False, Nothing)
        Application.DoEvents()
        Dim d As New clsDialoghi
        d.Passo(Of nsRifiutiP.frmVCER)(Sub(v) fnDoppioClick(v, "cer", "130205"))
        d.Esegui(Sub() fnSfoglia(m, "cer"))
        Assert.Equal("130205", fnTestoCampo(m, "cer"))
        ' The description is checked by its start only.
        Assert.StartsWith("scarti di olio minerale", fnTestoCampo(m, "descrizioneCer"))
        m.fnChiudiForm()
        Application.DoEvents()
    End Sub
End Class
