' Edits a document with a recipient party, a carrier party and a grid of articles. Setup fills the
' company pickers, the two value lists and the grid columns. Each company picker's browse icon
' opens search views and copies the chosen company's name, tax codes and an address into that
' party's fields. The CAP browse icons fill locality fields from a chosen comune. The public flag
' keeps the outcome of the last save.
Imports ns : Imports nsDB : Imports nsClient
Imports nsExcel : Imports nsWord
Imports nsControls

Public Class frmMDdt

    ''' <summary>
    ''' Runs the base setup first, then binds controls. Both company pickers share the same aziende
    ''' list and show its ragioneSociale column.
    ''' </summary>
    Protected Overrides Sub fnInitialize()
        MyBase.fnInitialize()
        ' Caricamento delle aziende
        id_Aziende__Des.setList(l.aziende, True, "ragioneSociale", Nothing, Nothing, False)
        id_Aziende__Tra.setList(l.aziende, True, "ragioneSociale", Nothing, Nothing, False)

        ' Caricamento delle tipologie
        ls_causaleTrasporto.setList(ls.causaleTrasporto, True, "value", Nothing, Nothing, "id", False, False)
        ls_trasportoACuraDi.setList(ls.trasportoACuraDi, True, "value", Nothing, Nothing, "id", False, False)

        ' Caricamento degli articoli
        ddt_articoli.fnAddColumn("articolo", "Articolo")
        ddt_articoli.fnAddColumn("unitaMisura", "Unità")
        ddt_articoli.fnAddColumn("quantita", "Q.tà")
    End Sub

    Protected Overrides Sub fnAssocia()
        MyBase.fnAssocia()
    End Sub

    Private totSenzaQuestoRecord As Decimal
    ''' <summary>
    ''' Holds blnSalvato from the last fnSalva call, so code holding the form can read whether that
    ''' save succeeded without keeping the result object.
    ''' </summary>
    Public ndSalvato As Boolean
    ''' <summary>
    ''' Delegates all saving to the base class and only records its outcome.
    ''' </summary>
    Public Overrides Function fnSalva() As clsSalvaRis
        fnSalva = MyBase.fnSalva
        ndSalvato = fnSalva.blnSalvato
    End Function


    ''' <summary>
    ''' Entering a company field switches the address tabs to the matching page. The field is then
    ''' selected again so focus is back on it after the tab change.
    ''' </summary>
    Private Sub id_Aziende__Des_evEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles id_Aziende__Des.evEnter
        tabIndirizzi.SelectTab("destinatario")
        id_Aziende__Des.Select()
    End Sub

    Private Sub id_Aziende__Tra_evEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles id_Aziende__Tra.evEnter
        tabIndirizzi.SelectTab("trasportatore")
        id_Aziende__Tra.Select()
    End Sub

    ' Destinatario
    Private Sub id_Aziende__Des_evIcoSfogliaClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles id_Aziende__Des.evIcoSfogliaClick
        Dim nRow As DataRow
        ' The search view returns the chosen company id. A value of zero or less means nothing was
        ' picked, and the whole handler does nothing.
        Dim id_PadreAzienda As Long = modAvvio.app.frm.fnApriFormVista_Ricerca(GetType(frmVAziende), Nothing, Me)
        If id_PadreAzienda > 0 Then
            nRow = db.fnExeDR("select * from aziende where id=" & id_PadreAzienda)
            id_Aziende__Des.setDataValue(id_PadreAzienda)
            desRagioneSociale.setDataValue(nRow.Item("ragioneSociale"))
            desCodiceFiscale.setDataValue(nRow.Item("codiceFiscale"))
            desPartitaIva.setDataValue(nRow.Item("partitaIva"))
            Dim fltPadre As New clsFilter(ns.ndEnum.enFilterType.Equal, "id_Padre", id_PadreAzienda)
            ' A second search lists only the sedi whose id_Padre equals the chosen company, so the
            ' user picks which address to use.
            Dim id_AziendeSede As Long = modAvvio.app.frm.fnApriFormVista_Ricerca(GetType(frmVAziende_Sedi), id_PadreAzienda, fltPadre, Me)
            nRow = db.fnExeDR("select * from aziende_sedi where id=" & id_AziendeSede)
            ' If no sede is chosen, the lookup finds no row. The address fields are then blanked
            ' rather than left with a previous party's data.
            If IsNothing(nRow) Then      ' Nel caso vengano associati solo i dati dell'azienda senza la sede
                desIndirizzo.setDataValue("")
                desNCivico.setDataValue("")
                desCAP.setDataValue("")
                desComune.setDataValue("")
                desProvincia.setDataValue("")
            Else
                desIndirizzo.setDataValue(nRow.Item("indirizzo"))
                desNCivico.setDataValue(nRow.Item("nCivico"))
                desCAP.setDataValue(nRow.Item("CAP"))
                desComune.setDataValue(nRow.Item("comune"))
                desProvincia.setDataValue(nRow.Item("provincia"))
            End If
        End If
    End Sub

    ' Trasportatore
    Private Sub id_Aziende__Tra_evIcoSfogliaClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles id_Aziende__Tra.evIcoSfogliaClick
        Dim id_PadreAzienda As Long = modAvvio.app.frm.fnApriFormVista_Ricerca(GetType(frmVAziende), Nothing, Me)
        If id_PadreAzienda > 0 Then
            Dim nRow As DataRow = db.fnExeDR("select * from aziende where id=" & id_PadreAzienda)
            id_Aziende__Tra.setDataValue(id_PadreAzienda)
            traRagioneSociale.setDataValue(nRow.Item("ragioneSociale"))
            traCodiceFiscale.setDataValue(nRow.Item("codiceFiscale"))
            traPartitaIva.setDataValue(nRow.Item("partitaIva"))
            ' The carrier needs no second search. Its address is taken from the sede flagged
            ' sedeLegale=1 for that company.
            nRow = db.fnExeDR("select * from aziende_sedi where sedeLegale=1 and id_Padre=" & id_PadreAzienda)
            If IsNothing(nRow) Then     ' Nel caso vengano associati solo i dati dell'azienda senza la sede legale
                traIndirizzo.setDataValue("")
                traNCivico.setDataValue("")
                traCAP.setDataValue("")
                traComune.setDataValue("")
                traProvincia.setDataValue("")
            Else
                traIndirizzo.setDataValue(nRow.Item("indirizzo"))
                traNCivico.setDataValue(nRow.Item("nCivico"))
                traCAP.setDataValue(nRow.Item("CAP"))
                traComune.setDataValue(nRow.Item("comune"))
                traProvincia.setDataValue(nRow.Item("provincia"))
            End If
        End If
    End Sub

    ' Destinatario
    Private Sub desCAP_evIcoSfogliaClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles desCAP.evIcoSfogliaClick
        Dim id_PadreComune As Long = modAvvio.app.frm.fnApriFormVista_Ricerca(GetType(frmVComuni), Nothing, Me)
        If id_PadreComune > 0 Then
            ' Looks up the chosen comune in the in-memory comuni list by id passed as text, and
            ' reads the first match. The frazione value goes into the address field, and values
            ' are written through Text, not setDataValue.
            Dim row As DataRow() = l.comuni.fnFind("id", id_PadreComune.ToString, Nothing)
            Me.desCAP.Text = row(0)("CAP")
            Me.desComune.Text = row(0)("comune")
            Me.desProvincia.Text = row(0)("provincia")
            Me.desIndirizzo.Text = row(0)("frazione")
        End If
    End Sub

    ' Trasportatore
    Private Sub traCAP_evIcoSfogliaClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles traCAP.evIcoSfogliaClick
        ' Works the same as the recipient's CAP browse, but fills the carrier's locality and
        ' address fields.
        Dim id_PadreComune As Long = modAvvio.app.frm.fnApriFormVista_Ricerca(GetType(frmVComuni), Nothing, Me)
        If id_PadreComune > 0 Then
            Dim row As DataRow() = l.comuni.fnFind("id", id_PadreComune.ToString, Nothing)
            Me.traCAP.Text = row(0)("CAP")
            Me.traComune.Text = row(0)("comune")
            Me.traProvincia.Text = row(0)("provincia")
            Me.traIndirizzo.Text = row(0)("frazione")
        End If
    End Sub

End Class
