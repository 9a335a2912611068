Imports Xunit

''' <summary>Aziende: the list with its filter and count, the azienda form with its sedi, delete.</summary>
<Collection("client")>
Public Class AziendeTests
    ''' <summary>
    ''' The client fixture shared through the "client" collection; every test here logs in through
    ''' it with fnAvvia, so the tests share one running client and one database.
    ''' </summary>
    Private c As ClientFixture
    Public Sub New(c As ClientFixture)
        Me.c = c
    End Sub

    ''' <summary>
    ''' The sedi child grid is looked up by control name through every nested container of the form;
    ''' fnCtl indexes the first match, so a missing name throws instead of returning Nothing.
    ''' </summary>
    Private Function fnSedi(m As Form) As DataGridView
        Return fnCtl(Of DataGridView)(m, "aziende_sedi")
    End Function

    ''' <summary>A new azienda, as the user enters it from the list: two sedi added through the CAP picker.</summary>
    Private Function fnNuovaAzienda(v As nsRifiutiP.frmVAziende, rs As String, legale2 As Boolean) As nsRifiutiP.frmMAziende
        ' Nuovo on the list menu opens the edit form; DoEvents lets it show before fnForm picks
        ' the last opened frmMAziende.
        fnMenu(v).btnNuovo.PerformClick()
        Application.DoEvents()
        Dim m = fnForm(Of nsRifiutiP.frmMAziende)()
        fnScrivi(m, "ragioneSociale", rs)
        fnScrivi(m, "partitaIva", "09876543210")
        fnScrivi(m, "codiceFiscale", "09876543210")
        fnScrivi(m, "autAlbo", "TO/555")
        fnSpunta(m, "destinatario", True)
        fnSpunta(m, "trasportatore", True)
        Dim g = fnSedi(m)
        ' Each pass adds one sede. The CAP browse button on the grid's new row (index Rows.Count -
        ' 1) opens the comune picker, and the queued step double-clicks the comune there. Milano
        ' fills row 0 and Torino row 1. A fresh clsDialoghi is used for each pass because Esegui
        ' asserts that its queue is empty at the end.
        For Each comune In {"Milano", "Torino"}
            Dim d As New clsDialoghi
            d.Passo(Of nsRifiutiP.frmVComuni)(Sub(p) fnDoppioClick(p, "comune", comune))
            d.Esegui(Sub() fnSfogliaCella(g, "cap", g.Rows.Count - 1))
        Next
        ' Row 0 is ticked as sede legale. With legale2, row 1 is ticked as well, which is what the
        ' second test needs to get the server's refusal.
        fnCella(g, "sedeLegale", 0, True)
        fnCella(g, "indirizzo", 0, "Via Manzoni")
        fnCella(g, "nCivico", 0, "3")
        fnCella(g, "indirizzo", 1, "Via Po")
        If legale2 Then fnCella(g, "sedeLegale", 1, True)
        Return m
    End Function

    <Fact>
    Public Sub Aziende_NewWithTwoSedi_Saved_Filtered_Reopened()
        ' Ticks Mod 1000000 appends up to six digits, so each run's name differs from rows left by
        ' earlier runs. For example, ticks ending in 4567890123 give "Trasporti Prova 890123". The
        ' lookups by ragioneSociale below rely on that name being unique.
        Dim rs As String = "Trasporti Prova " & Now.Ticks Mod 1000000
        Dim f = fnAvvia(c, "Amministratore", "admin")
        fnClick(f, "btnAziende")
        Dim v = fnForm(Of nsRifiutiP.frmVAziende)()
        Dim m = fnNuovaAzienda(v, rs, False)
        ' The grid's new row is left out of the count, so 2 means exactly the two sedi added.
        Assert.Equal(2, fnSedi(m).Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow))
        ' Cap and comune were never typed; the picker filled them from the comune chosen.
        Assert.Equal("20121", fnValore(fnSedi(m), "cap", 0))
        Assert.Equal("Torino", fnValore(fnSedi(m), "comune", 1))
        ' fnSalva returns the message boxes the sentinel caught during the save. An empty list
        ' means the save went through, and the form then disposes itself.
        Assert.Empty(fnSalva(m))
        Assert.True(m.IsDisposed)

        ' The saved data is read straight from the database, not from the form, to check what the
        ' server actually wrote.
        Dim id As Long = CLng(nsClient.modAvvio.db.fnExeScalar("select id from aziende where ragioneSociale = '" & rs & "'"))
        Dim sedi = nsClient.modAvvio.db.fnExeDT("select * from aziende_sedi where id_Padre = " & id & " order by nRiga")
        Assert.Equal(2, sedi.Rows.Count)
        Assert.Equal({True, False}, sedi.Rows.Cast(Of DataRow).Select(Function(r) ns.nvl(r("sedeLegale"), False)).ToArray)
        ' Provincia was never entered by hand. The values MI and TO come from the picker's rows,
        ' in nRiga order.
        Assert.Equal({"MI", "TO"}, sedi.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("provincia"))).ToArray)
        Assert.Equal({"Via Manzoni", "Via Po"}, sedi.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("indirizzo"))).ToArray)
        Assert.Equal("015146", sedi.Rows(0)("istatComune"))

        ' the list: the new azienda, the count, the ragione sociale filter (starts with)
        Assert.Contains(rs, fnColonna(v, "ragioneSociale"))
        Dim lbl = fnCtl(Of Label)(v, "lblNAziende")
        ' The count label must match the grid's own count, both before and after filtering.
        Assert.Equal(v.dgv.fnCount.ToString, lbl.Text)
        ' The filter uses the name without its last two characters, so "Trasporti Prova 123456"
        ' becomes "Trasporti Prova 1234". The list must still contain the full name, and every row
        ' must start with the shortened text. This shows the filter matches by prefix, not by
        ' equality.
        fnCtl(Of TextBox)(v, "fltRagioneSociale").Text = rs.Substring(0, rs.Length - 2)
        Application.DoEvents()
        Assert.Contains(rs, fnColonna(v, "ragioneSociale"))
        Assert.True(fnColonna(v, "ragioneSociale").All(Function(k) k.StartsWith(rs.Substring(0, rs.Length - 2))))
        Assert.Equal(fnColonna(v, "ragioneSociale").Count.ToString, lbl.Text)

        ' double-click: the azienda with its two sedi
        fnDoppioClick(v, "ragioneSociale", rs)
        ' DoEvents lets the double-click open the edit form before it is looked up.
        Application.DoEvents()
        m = fnForm(Of nsRifiutiP.frmMAziende)()
        Assert.Equal(rs, fnTestoCampo(m, "ragioneSociale"))
        Assert.True(fnSpuntato(m, "destinatario"))
        ' Intermediario was never ticked, so it must read back unchecked, next to the ticked
        ' destinatario.
        Assert.False(fnSpuntato(m, "intermediario"))
        Assert.Equal(2, fnSedi(m).Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow))
        Assert.Equal("Milano", fnValore(fnSedi(m), "comune", 0))
        Assert.Equal(True, fnValore(fnSedi(m), "sedeLegale", 0))
        ' Annulla closes the form without saving. The filter is then emptied so the shared list is
        ' left unfiltered.
        m.bttAnnulla.PerformClick()
        Application.DoEvents()
        fnCtl(Of TextBox)(v, "fltRagioneSociale").Text = ""
    End Sub

    <Fact>
    Public Sub Aziende_SecondSedeLegale_RefusedWithTheServersMessageOnTheGrid()
        Dim rs As String = "Due Sedi Legali " & Now.Ticks Mod 1000000
        Dim f = fnAvvia(c, "Amministratore", "admin")
        fnClick(f, "btnAziende")
        Dim v = fnForm(Of nsRifiutiP.frmVAziende)()

        ' a new azienda with two sedi legali: refused, nothing written, the form stays open
        Dim m = fnNuovaAzienda(v, rs, True)
        ' The save is refused: the form stays open, and the server's text comes back as a message
        ' box.
        Dim msg = fnSalva(m)
        Assert.False(m.IsDisposed)
        Assert.Contains(msg, Function(k) k.Contains("Solo una sede può essere indicata come 'sede legale'"))
        ' Nothing was written under this name, so the refusal happened before any insert.
        Assert.Equal(0, CInt(nsClient.modAvvio.db.fnExeScalar("select count(*) from aziende where ragioneSociale = '" & rs & "'")))
        ' The same text is set as the error of the sedeLegale cell in row 1, the second ticked
        ' row.
        Assert.Equal("Solo una sede può essere indicata come 'sede legale'", fnSedi(m).Rows(1).Cells("sedeLegale").ErrorText)

        ' the second one unticked: saved
        fnCella(fnSedi(m), "sedeLegale", 1, False)
        ' Once row 1 is unticked, the same form saves with no message and closes.
        Assert.Empty(fnSalva(m))
        Assert.True(m.IsDisposed)
        Dim id As Long = CLng(nsClient.modAvvio.db.fnExeScalar("select id from aziende where ragioneSociale = '" & rs & "'"))

        ' reopened, the second ticked again: refused, the first stays the only sede legale
        Assert.True(fnSeleziona(v, "ragioneSociale", rs))
        ' Modifica opens the row that fnSeleziona just made current.
        fnMenu(v).btnModifica.PerformClick()
        Application.DoEvents()
        m = fnForm(Of nsRifiutiP.frmMAziende)()
        fnCella(fnSedi(m), "sedeLegale", 1, True)
        msg = fnSalva(m)
        Assert.False(m.IsDisposed)
        Assert.Contains(msg, Function(k) k.Contains("Solo una sede può essere indicata come 'sede legale'"))
        Assert.Equal("Solo una sede può essere indicata come 'sede legale'", fnSedi(m).Rows(1).Cells("sedeLegale").ErrorText)
        ' The refused update left the stored sedi untouched, with one sede legale only.
        Assert.Equal(1, CInt(nsClient.modAvvio.db.fnExeScalar("select count(*) from aziende_sedi where sedeLegale = 1 and id_Padre = " & id)))
        ' The form still holds the refused edit. It is closed through fnChiudiForm, and DoEvents
        ' lets the close run before the test ends.
        m.fnChiudiForm()
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub Aziende_Delete_RefusedWhileAFormularioOrADdtPointsAtIt_ThenDone()
        Dim rs As String = "Da Eliminare " & Now.Ticks Mod 1000000
        Dim f = fnAvvia(c, "Amministratore", "admin")
        fnClick(f, "btnAziende")
        Dim v = fnForm(Of nsRifiutiP.frmVAziende)()
        Dim m = fnNuovaAzienda(v, rs, False)
        Assert.Empty(fnSalva(m))
        Dim id As Long = CLng(nsClient.modAvvio.db.fnExeScalar("select id from aziende where ragioneSociale = '" & rs & "'"))

        ' a formulario (trasportatore) and a DDT (destinatario) point at it
        Dim db = nsClient.modAvvio.db
        ' The hand-inserted rows take their ids from RO.fnNewId, the same source the client uses.
        Dim idF As Long = nsClient.modAvvio.RO.fnNewId()
        Dim idD As Long = nsClient.modAvvio.RO.fnNewId()
        ' The formulario points at the azienda as trasportatore through id_Aziende__Tra.
        ' tipoRecord 2 is the same value PickersTests passes when opening a scarico.
        Using cmd As New SqlClient.SqlCommand("insert into formulari (id, tipoRecord, dataRegistrazione, id_Aziende__Tra) values (@id, 2, @data, @az)")
            cmd.Parameters.AddWithValue("@id", idF)
            cmd.Parameters.AddWithValue("@data", Now.Date)
            cmd.Parameters.AddWithValue("@az", id)
            db.fnExeNonQuery(cmd)
        End Using
        ' The DDT points at the azienda as destinatario through id_Aziende__Des.
        Using cmd As New SqlClient.SqlCommand("insert into ddt (id, protocollo, data, id_Aziende__Des) values (@id, 0, @data, @az)")
            cmd.Parameters.AddWithValue("@id", idD)
            cmd.Parameters.AddWithValue("@data", Now.Date)
            cmd.Parameters.AddWithValue("@az", id)
            db.fnExeNonQuery(cmd)
        End Using

        ' There are three tries in a row. With both references the delete is refused. After the
        ' ddt row is removed it is still refused because of the formulario. After that row is also
        ' removed, the "" pass must delete with no message. The clsDialoghi has no steps; it only
        ' gathers the messages shown during the click and checks its empty queue.
        For Each rif In {"ddt", "formulari", ""}
            Assert.True(fnSeleziona(v, "ragioneSociale", rs))
            Dim d As New clsDialoghi
            d.Esegui(Sub() fnMenu(v).btnElimina.PerformClick())
            If rif = "" Then
                Assert.Empty(d.messaggi)
                Exit For
            End If
            ' refused with the server's message: the azienda and its sedi stay, listed
            Assert.Single(d.messaggi)
            ' Exactly one message per refused try, starting with the server's failure text.
            Assert.StartsWith("Eliminazione fallita", d.messaggi(0))
            ' The refused delete removed neither the azienda nor either of its two sedi.
            Assert.Equal(1, CInt(db.fnExeScalar("select count(*) from aziende where id = " & id)))
            Assert.Equal(2, CInt(db.fnExeScalar("select count(*) from aziende_sedi where id_Padre = " & id)))
            Assert.Contains(rs, fnColonna(v, "ragioneSociale"))
            ' one reference fewer, and the user tries again
            db.fnExeNonQuery("delete from " & rif & " where id = " & If(rif = "ddt", idD, idF))
        Next
        ' The last try removed the azienda, its sedi too, and its row in the list.
        Assert.Equal(0, CInt(db.fnExeScalar("select count(*) from aziende where id = " & id)))
        Assert.Equal(0, CInt(db.fnExeScalar("select count(*) from aziende_sedi where id_Padre = " & id)))
        Assert.DoesNotContain(rs, fnColonna(v, "ragioneSociale"))
    End Sub

    <Fact>
    Public Sub Aziende_SedeDeleted_TheCapPickedForTheRowBelowFillsThatRow()
        Dim rs As String = "Sede Tolta " & Now.Ticks Mod 1000000
        Dim f = fnAvvia(c, "Amministratore", "admin")
        fnClick(f, "btnAziende")
        Dim v = fnForm(Of nsRifiutiP.frmVAziende)()
        Dim m = fnNuovaAzienda(v, rs, False)
        Assert.Empty(fnSalva(m))
        Dim id As Long = CLng(nsClient.modAvvio.db.fnExeScalar("select id from aziende where ragioneSociale = '" & rs & "'"))

        ' reopened: the first sede (Milano) deleted, then the CAP of the one left (Torino) changed to Roma
        fnDoppioClick(v, "ragioneSociale", rs)
        Application.DoEvents()
        m = fnForm(Of nsRifiutiP.frmMAziende)()
        Dim g = fnSedi(m)
        ' The Delete key on row 0 removes Milano, and Torino moves up into row 0.
        fnEliminaRiga(g, 0)
        Assert.Equal("Torino", fnValore(g, "comune", 0))
        Dim d As New clsDialoghi
        d.Passo(Of nsRifiutiP.frmVComuni)(Sub(p) fnDoppioClick(p, "comune", "Roma"))
        ' The CAP picker is opened on row 0, the row Torino now occupies; the pick must land in
        ' that same row.
        d.Esegui(Sub() fnSfogliaCella(g, "cap", 0))
        Assert.Equal("Roma", fnValore(g, "comune", 0))
        ' Both comune and cap now come from the Roma pick.
        Assert.Equal("00118", fnValore(g, "cap", 0))
        Assert.Empty(fnSalva(m))
        ' After the save, the database holds one sede only, Roma: the deleted row is gone and the
        ' changed one is updated.
        Assert.Equal({"Roma"}, nsClient.modAvvio.db.fnExeDT("select comune from aziende_sedi where id_Padre = " & id).Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray)
    End Sub
End Class
