Imports System.Data.SqlClient
Imports System.IO
Imports nsRifiutiP
Imports nsClient.modAvvio

''' <summary>
''' Operations of the carico/scarico register made as a user makes them: the register list (frmAvvio, Carico/Scarico),
''' Nuovo and the chooser, the edit forms filled and saved. Each test works on a CER of its own (the register links
''' scarichi to the carichi of the same CER) and clears its operations afterwards.
''' </summary>
Public Module operazioni
    ''' <summary>The register list (opened from the main window's menu if it is not open yet).</summary>
    Public Function fnRegistro(c As RegistroFixture) As frmVCaricoScarico
        If IsNothing(fnUltimo(Of frmVCaricoScarico)()) Then fnVoce(c.avvio, "btnCaricoScarico").PerformClick()
        Return fnUltimo(Of frmVCaricoScarico)()
    End Function

    Public Function fnCer() As String
        Return "T" & RO.fnNewId()
    End Function

    ''' <summary>A company with its registered office, saved through the server.</summary>
    Public Function fnAzienda(nome As String) As Long
        Dim az = RO.fnNewRecord("aziende", True, New Dictionary(Of String, Object)).dati
        az("ragioneSociale") = nome
        az("codiceFiscale") = "CF" & az.id
        az("autAlbo") = "ALBO" & az.id
        Dim sede = az.lstTabelleMolti("aziende_sedi").newRow()
        sede("sedeLegale") = True
        sede("indirizzo") = "Via Roma"
        sede("nCivico") = "1"
        sede("CAP") = "35100"
        sede("comune") = "Padova"
        sede("provincia") = "PD"
        RO.fnSaveRecord(az, az, Nothing)
        Return az.id
    End Function

    ''' <summary>Nuovo, the chooser's button (btnCarico, btnGiacenza), then frmMCarico filled; not saved.</summary>
    Public Function fnNuovoCarico(c As RegistroFixture, scelta As String, cer As String, kg As String) As frmMCarico
        Dim v = fnRegistro(c)
        fnConDialoghi(Sub() fnVoce(v, "btnNuovo").PerformClick(), Function(f) TypeOf f Is frmScegliCaricoScarico AndAlso fnClicca(f, scelta))
        Dim m = fnUltimo(Of frmMCarico)()
        fnDigita(m, "cer", cer)
        fnDigita(m, "descrizioneCer", "rifiuto di prova")
        fnDigita(m, "quantitaKg", kg)
        fnDigita(m, "statoFisico", "2")
        Return m
    End Function

    ''' <summary>A carico saved; its id.</summary>
    Public Function fnCarico(c As RegistroFixture, cer As String, kg As String) As Long
        Dim m = fnNuovoCarico(c, "btnCarico", cer, kg)
        fnSalva(m)
        If messaggi.Count > 0 Then Throw New Exception(String.Join(vbLf, messaggi))
        Return m.s.dati.id
    End Function

    ''' <summary>
    ''' Nuovo, Scarico, Rifiuto (the server has ddt = 1), then frmMScarico filled: the destinatario and its sede
    ''' picked from their lists, the FIR number, CER, kg, stato fisico and activity; not saved.
    ''' </summary>
    Public Function fnNuovoScarico(c As RegistroFixture, cer As String, kg As String) As frmMScarico
        Dim nome = "Destinatario " & RO.fnNewId()
        Dim idAz = fnAzienda(nome)
        Dim v = fnRegistro(c)
        fnConDialoghi(Sub() fnVoce(v, "btnNuovo").PerformClick(),
                      Function(f) TypeOf f Is frmScegliCaricoScarico AndAlso fnClicca(f, "btnScarico"),
                      Function(f) TypeOf f Is frmScegliRifiutoMateriale AndAlso fnClicca(f, "btnRifiuto"))
        Dim m = fnUltimo(Of frmMScarico)()
        Dim idSede As Long = db.fnExeScalar("select id from aziende_sedi where id_Padre = " & idAz)
        fnConDialoghi(Sub() fnSfoglia(m, "id_Aziende__Des"),
                      Function(f) TypeOf f Is frmVAziende AndAlso fnPoi(f, Sub() fnDigita(f, "fltRagioneSociale", nome)) AndAlso fnScegli(f, idAz),
                      Function(f) TypeOf f Is frmVAziende_Sedi AndAlso fnScegli(f, idSede))
        fnDigita(m, "nFormulario", "FIR" & m.s.dati.id)
        fnDigita(m, "CER", cer)
        fnDigita(m, "descrizioneCER", "rifiuto di prova")
        fnDigita(m, "quantitaKg", kg)
        fnDigita(m, "statoFisico", "2")
        fnDigita(m, "codAttivitaDest", "R13")
        Return m
    End Function

    ''' <summary>A scarico saved; its id.</summary>
    Public Function fnScarico(c As RegistroFixture, cer As String, kg As String) As Long
        Dim m = fnNuovoScarico(c, cer, kg)
        fnSalva(m)
        If messaggi.Count > 0 Then Throw New Exception(String.Join(vbLf, messaggi))
        Return m.s.dati.id
    End Function

    ''' <summary>Salva on an edit form; the messages it shows are in messaggi.</summary>
    Public Sub fnSalva(m As Form)
        fnConDialoghi(Sub() fnVoce(m, "bttSalva").PerformClick())
    End Sub

    ''' <summary>The register list refreshed, the record id selected in it.</summary>
    Public Function fnSelezionaInRegistro(c As RegistroFixture, id As Long) As frmVCaricoScarico
        Dim v = fnRegistro(c)
        v.dgv.fnRefresh()
        fnSeleziona(v, id)
        Return v
    End Function

    Public Function fnValore(sql As String, Optional cer As String = Nothing) As Object
        Dim cm As New SqlCommand(sql)
        cm.Parameters.Add("@cer", SqlDbType.VarChar).Value = If(cer, "")
        Return db.fnExeScalar(cm)
    End Function

    ''' <summary>The test's operations (those of its CER): links and operations deleted.</summary>
    Public Sub fnPulisci(cer As String)
        For Each testo In {"delete from formulari_scarichi where id_Padre in (select id from formulari where cer = @cer) or id_formulari__S in (select id from formulari where cer = @cer)",
                         "delete from formulari where cer = @cer"}
            Dim cm As New SqlCommand(testo)
            cm.Parameters.Add("@cer", SqlDbType.VarChar).Value = cer
            db.fnExeNonQuery(cm)
        Next
    End Sub

    ''' <summary>The files that the Office stand-in printed while azione ran.</summary>
    Public Function fnStampe(c As RegistroFixture, azione As Action) As List(Of String)
        Directory.CreateDirectory(c.stampe)
        Dim prima As New HashSet(Of String)(Directory.GetFiles(c.stampe))
        azione()
        Return Directory.GetFiles(c.stampe).Where(Function(f) Not prima.Contains(f)).ToList
    End Function
End Module
