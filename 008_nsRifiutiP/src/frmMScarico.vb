' Edits an unload record for a CER code. It fills the lookup lists, lets the user choose a
' destination, an intermediary and a transporter company and copies their data and an address into
' the form, and picks CER codes and municipalities from search views. Each time the CER changes,
' and once after the record is bound, it works out the stock available for that CER without the
' current record. It stores that figure in totSenzaQuestoRecord and then calls stampaGiacenza.
Imports System.Data.SqlClient
Imports ns
Imports nsClient

Partial Public Class frmMScarico
    Inherits frmModelloMod

    ''' <summary>
    ''' The base initialisation runs first, then the lists are attached. The three company pickers
    ''' share the same l.aziende list and show ragioneSociale.
    ''' </summary>
    Protected Overrides Sub fnInitialize()
        MyBase.fnInitialize()
        id_Aziende__Des.setList(l.aziende, True, "ragioneSociale", Nothing, Nothing, False)
        id_Aziende__Tra.setList(l.aziende, True, "ragioneSociale", Nothing, Nothing, False)
        id_Aziende__Int.setList(l.aziende, True, "ragioneSociale", Nothing, Nothing, False)
        statoFisico.setList(ls.statoFisico, True, "value", Nothing, Nothing, "id", False, False)
        ' Two equality filters on rda are combined with clsFilterOr, so the activity list holds
        ' only rows whose rda is R or D.
        Dim flt As clsFilter = New clsFilter(ndEnum.enFilterType.equal, "rda", "R")
        Dim flt2 As clsFilter = New clsFilter(ndEnum.enFilterType.equal, "rda", "D")
        codAttivitaDest.setList(l.attivitaImpiantiDestinazione, True, "codice", New clsFilterOr(flt, flt2), Nothing, "rda,id", False, False)
        classePericolosita.setList(ls.classePericolosita, True, "value", Nothing, Nothing, "id", False, False)
    End Sub
    ''' <summary>
    ''' Calls the CER handler directly after base binding, so the stock figure is computed for the
    ''' bound record's CER without waiting for a user edit.
    ''' </summary>
    Protected Overrides Sub fnAssocia()
        MyBase.fnAssocia()
        CER_evDataValueChanged(Me, New EventArgs())
    End Sub
    ''' <summary>
    ''' Entering a company picker selects the address tab page with the matching name, so the
    ''' visible address fits the company being edited.
    ''' </summary>
    Private Sub id_Aziende__Des_evEnter(sender As Object, e As System.EventArgs) Handles id_Aziende__Des.evEnter
        tabIndirizzi.SelectTab("destinatario")
    End Sub
    Private Sub id_Aziende__Int_evEnter(sender As Object, e As System.EventArgs) Handles id_Aziende__Int.evEnter
        tabIndirizzi.SelectTab("intermediario")
    End Sub
    Private Sub id_Aziende__Tra_evEnter(sender As Object, e As System.EventArgs) Handles id_Aziende__Tra.evEnter
        tabIndirizzi.SelectTab("trasportatore")
    End Sub
    ''' <summary>
    ''' A returned id greater than zero means a company was chosen. Its data goes into the des
    ''' fields, then a second search lists only that company's sites through the id_Padre filter.
    ''' </summary>
    Private Sub id_Aziende__Des_evIcoSfogliaClick(sender As Object, e As System.EventArgs) Handles id_Aziende__Des.evIcoSfogliaClick
        Dim idAzienda As Long = app.frm.fnApriFormVista_Ricerca(GetType(frmVAziende), Nothing, Me)
        If idAzienda > 0 Then
            Dim rw As DataRow = db.fnExeDR("select * from aziende where id=" & idAzienda)
            id_Aziende__Des.setDataValue(idAzienda)
            desRagioneSociale.setDataValue(rw!ragioneSociale)
            desCodiceFiscale.setDataValue(rw!codiceFiscale)
            desAutAlbo.setDataValue(rw!autAlbo)
            desAutAlboData.setDataValue(rw!autAlboData)

            Dim flt As clsFilter = New clsFilter(ndEnum.enFilterType.equal, "id_Padre", idAzienda)
            Dim idSede As Long = app.frm.fnApriFormVista_Ricerca(GetType(frmVAziende_Sedi), idAzienda, flt, Me)
            rw = db.fnExeDR("select * from aziende_sedi where id=" & idSede)
            ' If the site query yields no row, the address fields are blanked so the previous
            ' company's address is not left behind.
            If IsNothing(rw) Then
                desIndirizzo.setDataValue("")
                desNCivico.setDataValue("")
                desCAP.setDataValue("")
                desComune.setDataValue("")
                desProvincia.setDataValue("")
                desIstatComune.setDataValue("")
                desIstatProvincia.setDataValue("")
            Else
                desIndirizzo.setDataValue(rw!indirizzo)
                desNCivico.setDataValue(rw!nCivico)
                desCAP.setDataValue(rw!CAP)
                desComune.setDataValue(rw!comune)
                desProvincia.setDataValue(rw!provincia)
                desIstatComune.setDataValue(rw!istatComune)
                desIstatProvincia.setDataValue(rw!istatProvincia)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Unlike the destination picker, no site search is shown: the intermediary's address comes
    ''' from the site with sedeLegale=1.
    ''' </summary>
    Private Sub id_Aziende__Int_evIcoSfogliaClick(sender As Object, e As System.EventArgs) Handles id_Aziende__Int.evIcoSfogliaClick
        Dim idAzienda As Long = app.frm.fnApriFormVista_Ricerca(GetType(frmVAziende), Nothing, Me)
        If idAzienda > 0 Then
            Dim rw As DataRow = db.fnExeDR("select * from aziende where id=" & idAzienda)
            id_Aziende__Int.setDataValue(idAzienda)
            intRagioneSociale.setDataValue(rw!ragioneSociale)
            intCodiceFiscale.setDataValue(rw!codiceFiscale)
            intAutAlbo.setDataValue(rw!autAlbo)
            intAutAlboData.setDataValue(rw!autAlboData)

            rw = db.fnExeDR("select * from aziende_sedi where sedeLegale=1 and id_Padre=" & idAzienda)
            If IsNothing(rw) Then
                intIndirizzo.setDataValue("")
                intNCivico.setDataValue("")
                intCAP.setDataValue("")
                intComune.setDataValue("")
                intProvincia.setDataValue("")
                intIstatComune.setDataValue("")
                intIstatProvincia.setDataValue("")
            Else
                intIndirizzo.setDataValue(rw!indirizzo)
                intNCivico.setDataValue(rw!nCivico)
                intCAP.setDataValue(rw!CAP)
                intComune.setDataValue(rw!comune)
                intProvincia.setDataValue(rw!provincia)
                intIstatComune.setDataValue(rw!istatComune)
                intIstatProvincia.setDataValue(rw!istatProvincia)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same flow as the intermediary: company data first, then the sedeLegale=1 site of that
    ''' company, or blank address fields when it has none.
    ''' </summary>
    Private Sub id_Aziende__Tra_evIcoSfogliaClick(sender As Object, e As System.EventArgs) Handles id_Aziende__Tra.evIcoSfogliaClick
        Dim idAzienda As Long = app.frm.fnApriFormVista_Ricerca(GetType(frmVAziende), Nothing, Me)
        If idAzienda > 0 Then
            Dim rw As DataRow = db.fnExeDR("select * from aziende where id=" & idAzienda)
            id_Aziende__Tra.setDataValue(idAzienda)
            traRagioneSociale.setDataValue(rw!ragioneSociale)
            traCodiceFiscale.setDataValue(rw!codiceFiscale)
            traAutAlbo.setDataValue(rw!autAlbo)
            traAutAlboData.setDataValue(rw!autAlboData)

            rw = db.fnExeDR("select * from aziende_sedi where sedeLegale=1 and id_Padre=" & idAzienda)
            If IsNothing(rw) Then
                traIndirizzo.setDataValue("")
                traNCivico.setDataValue("")
                traCAP.setDataValue("")
                traComune.setDataValue("")
                traProvincia.setDataValue("")
                traIstatComune.setDataValue("")
                traIstatProvincia.setDataValue("")
            Else
                traIndirizzo.setDataValue(rw!indirizzo)
                traNCivico.setDataValue(rw!nCivico)
                traCAP.setDataValue(rw!CAP)
                traComune.setDataValue(rw!comune)
                traProvincia.setDataValue(rw!provincia)
                traIstatComune.setDataValue(rw!istatComune)
                traIstatProvincia.setDataValue(rw!istatProvincia)
            End If
        End If
    End Sub

    Private Sub CER_evDataValueChanged(sender As Object, e As System.EventArgs) Handles CER.evDataValueChanged
        ' The Using block closes the connection after all three queries and the giacenza refresh.
        Using CN As SqlConnection = db.fnOpenCn

            ' The left join keeps registered loads that have no linked unloads yet. For those,
            ' totScarico comes back null and is counted as 0, so the full load quantity stays in
            ' stock. totScarico is what the links took from this load. Loads
            ' already marked as fully unloaded are skipped.
            Dim sql As String = "select F.id,F.nRegistrazione,F.dataRegistrazione,F.cer,F.scaricatoCompletamente,F.quantitaKg as totCarico,sum(FCtemp.quantitaKg__S) as totScarico,count(F2.id) as nRighe " & _
                                "from formulari F " & _
                                "left join formulari_scarichi FCtemp on FCtemp.id_Padre=F.id " & _
                                "left join formulari F2 on F2.id=FCtemp.id_formulari__S " & _
                                "where F.cer=@cer and F.scaricatoCompletamente=0 and (F.tipoRecord = 0 Or F.tipoRecord = 1) and (F.nRegistrazione is not null) " & _
                                "group by F.id,F.nRegistrazione,F.dataRegistrazione,F.cer,F.scaricatoCompletamente,F.quantitaKg order by F.nRegistrazione"
            ' One command is reused for all three queries. The @cer parameter added here stays
            ' bound while only CommandText changes.
            Dim cmd As SqlCommand = New SqlCommand(sql, CN)
            cmd.Parameters.Add("@cer", SqlDbType.VarChar).Value = CER.ndDataValue
            Dim dr As DataTable = db.fnExeDT(cmd)

            ' Adds up what is left of each open registered load. Example: a 1000 kg load with
            ' links taking 300 kg gives 700, and a 500 kg load with no links gives 500, so the
            ' total is 1200.
            Dim totRegistrazioni As Decimal = 0
            For Each rw As DataRow In dr.Rows
                totRegistrazioni += (nvl(rw!totCarico, 0) - nvl(rw!totScarico, 0))
            Next

            ' Loads without nRegistrazione count at their full quantity, and
            ' scaricatoCompletamente is not checked for them.
            sql = "select sum(F.quantitaKg) as totCarico from formulari F where F.cer=@cer and (F.tipoRecord = 0 Or F.tipoRecord = 1) and (nRegistrazione is null) "
            cmd.CommandText = sql
            Dim totRegistrazioneDaNonRegistrare As Decimal = nvl(db.fnExeScalar(cmd), 0)

            ' Unregistered unload records (tipoRecord 2) use quantitaKgVerificato when set, else
            ' quantitaKg. The F.id filter leaves out the record being edited, so its own quantity
            ' is not subtracted.
            sql = "select sum(case when F.quantitaKgVerificato is not null then F.quantitaKgVerificato else F.quantitaKg end) as totScarico " & _
                  "from formulari F " & _
                  "where F.cer=@cer and F.tipoRecord = 2 and F.nRegistrazione is null and F.id<>" & s.dati.id
            cmd.CommandText = sql
            Dim totScaricoDaNonRegistrare As Decimal = nvl(db.fnExeScalar(cmd), 0D)

            ' Example: with 1200 kg from registered loads, 400 kg of unregistered loads and 250 kg
            ' of other unregistered unloads, the value is 1200 + 400 - 250 = 1350.
            totSenzaQuestoRecord = totRegistrazioni + totRegistrazioneDaNonRegistrare - totScaricoDaNonRegistrare

            ' Runs after totSenzaQuestoRecord is assigned, so stampaGiacenza uses the value just
            ' computed.
            stampaGiacenza()
        End Using
    End Sub

    ''' <summary>
    ''' The chosen id is looked up in the cached l.cer list, and the first match supplies both the
    ''' code and its description.
    ''' </summary>
    Private Sub cer_evIcoSfogliaClick(sender As Object, e As System.EventArgs) Handles CER.evIcoSfogliaClick
        Dim idCER As Long = app.frm.fnApriFormVista_Ricerca(GetType(frmVCER), Nothing, Me)
        If idCER > 0 Then
            Dim r() As DataRow = l.cer.fnFind("id", idCER.ToString(), Nothing)
            CER.setDataValue(r(0).Item("cer"))
            descrizioneCER.setDataValue(r(0).Item("descrizioneCer"))
        End If

    End Sub

    ''' <summary>
    ''' The municipality row from l.comuni is written straight to the Text properties, not through
    ''' setDataValue. Its frazione goes into the address field.
    ''' </summary>
    Private Sub desCAP_evIcoSfogliaClick(sender As Object, e As System.EventArgs) Handles desCAP.evIcoSfogliaClick
        Dim idRecord As Long = app.frm.fnApriFormVista_Ricerca(GetType(frmVComuni), Nothing, Me)
        If idRecord > 0 Then
            Dim r() As DataRow = l.comuni.fnFind("id", idRecord.ToString(), Nothing)
            desCAP.Text = r(0).Item("CAP")
            desComune.Text = r(0).Item("comune")
            desProvincia.Text = r(0).Item("provincia")
            desIstatComune.Text = r(0).Item("istatComune")
            desIstatProvincia.Text = r(0).Item("istatProvincia")
            desIndirizzo.Text = r(0).Item("frazione")
        End If
    End Sub
    ''' <summary>
    ''' Same lookup as the destination CAP, but it fills the intermediary's address fields.
    ''' </summary>
    Private Sub intCAP_evIcoSfogliaClick(sender As Object, e As System.EventArgs) Handles intCAP.evIcoSfogliaClick
        Dim idRecord As Long = app.frm.fnApriFormVista_Ricerca(GetType(frmVComuni), Nothing, Me)
        If idRecord > 0 Then
            Dim r() As DataRow = l.comuni.fnFind("id", idRecord.ToString(), Nothing)
            intCAP.Text = r(0).Item("CAP")
            intComune.Text = r(0).Item("comune")
            intProvincia.Text = r(0).Item("provincia")
            intIstatComune.Text = r(0).Item("istatComune")
            intIstatProvincia.Text = r(0).Item("istatProvincia")
            intIndirizzo.Text = r(0).Item("frazione")
        End If
    End Sub
End Class
