Imports nsClient.modAvvio
Imports Xunit

''' <summary>
''' The Prg menu of the client's main window, clicked by the prg user behind the expiry check.
''' </summary>
<Collection("client")>
Public Class PrgMenuTests
    ''' <summary>
    ''' xUnit passes the one ClientFixture of the "client" collection to each test through this
    ''' constructor, and each test hands it to fnAvvia to open its own main window.
    ''' </summary>
    Private c As ClientFixture
    Public Sub New(c As ClientFixture)
        Me.c = c
    End Sub

    ''' <summary>
    ''' Matches a grid row by the "id" column of the DataRowView behind it, compared as Long. It
    ''' returns Nothing when no row has that id, and a later test relies on that to check a
    ''' deletion.
    ''' </summary>
    Private Shared Function fnRiga(griglia As DataGridView, id As Long) As DataGridViewRow
        Return griglia.Rows.Cast(Of DataGridViewRow).FirstOrDefault(Function(r) CLng(DirectCast(r.DataBoundItem, DataRowView)("id")) = id)
    End Function

    <Fact>
    Public Sub Liste_ShowsTheListRows_ARowIsEditedAndSaved()
        Dim f = fnAvvia(c, "prg", "prg")
        ' A fresh id is both the key and part of nameList, so the row clashes with no other row
        ' and the cleanup deletes only it.
        Dim id As Long = RO.fnNewId()
        ' The row goes straight into the database before the menu is clicked, so the list form
        ' reads it when it loads.
        db.fnExeNonQuery("insert into _list (id, nameList, code, value) values (" & id & ", 'prova" & id & "', 1, 'prima')")
        Try
            fnClick(f, "mnuListe")
            Dim v = fnForm(Of nsClient.frmVList)()
            Dim griglia As DataGridView = v.dgv.ndGriglia
            Dim colValore As Integer = griglia.Columns("value").Index
            ' Making a cell of that row current selects the row that Modifica will open.
            griglia.CurrentCell = fnRiga(griglia, id).Cells(colValore)

            ' DoEvents after each click lets the form that the click opens appear before fnForm
            ' looks it up.
            fnMembro(v, "mnu").btnModifica.PerformClick()
            Application.DoEvents()
            Dim m = fnForm(Of nsClient.frmMList)()
            Dim valore = fnCtl(m, "value")
            Assert.Equal("prima", valore.Text)
            valore.Text = "dopo"
            fnMembro(m, "bttSalva").PerformClick()
            Application.DoEvents()

            ' A successful Salva closes the edit form, so a form that is still open here means the
            ' save failed.
            Assert.True(m.IsDisposed)
            ' The new value is checked both in the table and in the list form's grid, which shows
            ' it without being reopened.
            Assert.Equal("dopo", CStr(db.fnExeScalar("select value from _list where id = " & id)))
            Assert.Equal("dopo", CStr(fnRiga(griglia, id).Cells(colValore).Value))
            v.Close()
        Finally
            ' The cleanup runs in Finally, so the inserted row is removed even when an assertion
            ' fails.
            db.fnExeNonQuery("delete from _list where id = " & id)
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Utenti_ShowsTheUsers_NascondiHidesTheMenu()
        Dim f = fnAvvia(c, "prg", "prg")
        Try
            fnClick(f, "mnuUtenti")
            Dim v = fnForm(Of nsClient.frmVUsers)()
            Assert.Equal(GetType(nsClient.frmVUsers), v.GetType)
            ' The users list must hold the prg user that this test logged in with.
            Assert.Contains(v.dgv.ndDataSource.ndDt.Rows.Cast(Of DataRow), Function(r) CStr(r("userName")) = "prg")
            v.Close()

            fnClick(f, "mnuNascondi")
            ' Nascondi hides the whole mnuPrg menu strip of the main window.
            Assert.False(DirectCast(fnMembro(f, "mnuPrg"), MenuStrip).Visible)
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub CheckNomi_ResultInAMessageBoxAndOnTheClipboard()
        Dim f = fnAvvia(c, "prg", "prg")
        Try
            Dim testo As String = Nothing
            ' The callback sees the forms that open during the click. It returns False for any
            ' form whose type name is not MessageBoxForm, and for the message box it reads the
            ' text, closes it and returns True.
            fnModale(Sub() fnClick(f, "btnCheckDbName"), Function(frm)
                                                             If frm.GetType.Name <> "MessageBoxForm" Then Return False
                                                             testo = fnTestoMsgBox(frm)
                                                             frm.Close()
                                                             Return True
                                                         End Function)
            ' The expected text comes from running the same name check directly on db, so the test
            ' holds whatever the database contains. It must match both the box and the clipboard.
            Dim atteso As String = New nsCheckDB.clsCheckDB(db).fnCheckName().ToString
            Assert.Equal(atteso, testo)
            Assert.Equal(atteso, Clipboard.GetText())
        Finally
            f.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Check valori clicked: the message of nsCheckDB's message box, and, when it has details, the text that
    ''' frmDettagli shows and the clipboard after its Copia.
    ''' </summary>
    Private Function fnCheckValori(f As Form) As String()
        ' These stay Nothing when the box has no details, which gives the {"Tutto OK", Nothing,
        ' Nothing} that the clean-database test expects.
        Dim msg As String = Nothing, dettagli As String = Nothing, appunti As String = Nothing
        ' aperti makes sure Dettagli is clicked only once, even though the callback may see the
        ' message box again.
        Dim aperti As Boolean = False
        fnModale(Sub() fnClick(f, "btnCheckDbValue"), Function(frm)
                                                          If frm.GetType.Name = "frmDettagli" Then
                                                              dettagli = fnCtl(frm, "txtDettagli").Text
                                                              ' Copia is clicked before the clipboard is read, so
                                                              ' appunti holds what that button put there.
                                                              DirectCast(fnCtl(frm, "btnCopiaInAppunti"), Button).PerformClick()
                                                              appunti = Clipboard.GetText()
                                                              DirectCast(fnCtl(frm, "btnChiudi"), Button).PerformClick()
                                                          ElseIf TypeOf frm Is nsCheckDB.frmMessageBox Then
                                                              msg = DirectCast(frm, nsCheckDB.frmMessageBox).ndMessage
                                                              If fnCtl(frm, "btnDettagli").Visible AndAlso Not aperti Then
                                                                  aperti = True
                                                                  ' BeginInvoke queues the Dettagli click so it runs
                                                                  ' after this callback returns; frmDettagli then
                                                                  ' arrives as its own call.
                                                                  frm.BeginInvoke(Sub() DirectCast(fnCtl(frm, "btnDettagli"), Button).PerformClick())
                                                              ElseIf Not fnCtl(frm, "btnDettagli").Visible OrElse Not IsNothing(dettagli) Then
                                                                  DirectCast(fnCtl(frm, "btnOk"), Button).PerformClick()
                                                                  Return True
                                                              End If
                                                          End If
                                                          Return False
                                                      End Function)
        Return {msg, dettagli, appunti}
    End Function

    <Fact>
    Public Sub CheckValori_CleanDatabaseTuttoOK_PlantedOrphanIdPadreInTheDetails()
        Dim f = fnAvvia(c, "prg", "prg")
        Dim idOrfano As Long = RO.fnNewId()
        Try
            ' On a clean database the box says Tutto OK and has no details, so no details form is
            ' opened.
            Assert.Equal({"Tutto OK", Nothing, Nothing}, fnCheckValori(f))

            ' This aziende_sedi row points to id_Padre 88888888, and the value check must report
            ' that parent in its details.
            db.fnExeNonQuery("insert into aziende_sedi (id, id_Padre, nRiga) values (" & idOrfano & ", 88888888, 0)")
            Dim ris = fnCheckValori(f)
            Assert.Equal("Ci sono degli errori; vedi dettagli", ris(0))
            Assert.Contains("id_Padre 88888888 della tabella aziende_sedi", ris(1))
            ' The clipboard after Copia holds exactly the details text.
            Assert.Equal(ris(1), ris(2))
        Finally
            db.fnExeNonQuery("delete from aziende_sedi where id = " & idOrfano)
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub SincronizzaCartellaModelli_BringsTheServersNewModello()
        Dim f = fnAvvia(c, "prg", "prg")
        Dim nome As String = "prova" & RO.fnNewId() & ".doc"
        ' The server's update folder sits under the temp path, in a folder named after this
        ' project's port.
        Dim server As String = IO.Path.Combine(IO.Path.GetTempPath(), "server" & porta.numero, "_clientUpdate")
        Dim client As String = IO.Path.Combine(app.path, "modelli", nome)
        ' The modello is written only to the server's modelliSrc; the sync must bring it into the
        ' client's modelli folder.
        IO.File.WriteAllText(IO.Path.Combine(server, "modelliSrc", nome), "modello di prova")
        Try
            fnClick(f, "mnuSincronizzaCartellaModelli")
            Assert.Equal("modello di prova", IO.File.ReadAllText(client))
        Finally
            ' File.Delete does nothing for a missing file, so the loop can also delete the
            ' server's modelli copy and the client copy when the sync never made them.
            For Each file In {IO.Path.Combine(server, "modelliSrc", nome), IO.Path.Combine(server, "modelli", nome), client}
                IO.File.Delete(file)
            Next
            f.Close()
        End Try
    End Sub


    ''' <summary>The list form's other edits on _list: Nuovo opens the same edit form on a new row, Elimina deletes.</summary>
    <Fact>
    Public Sub Liste_NuovoAddsARow_EliminaDeletesIt()
        Dim f = fnAvvia(c, "prg", "prg")
        Dim nome As String = "prova" & RO.fnNewId()
        Try
            fnClick(f, "mnuListe")
            Dim v = fnForm(Of nsClient.frmVList)()
            ' Nuovo opens the same frmMList used for editing, on an empty row.
            fnMembro(v, "mnu").btnNuovo.PerformClick()
            Application.DoEvents()
            Dim m = fnForm(Of nsClient.frmMList)()
            fnCtl(m, "nameList").Text = nome
            fnCtl(m, "code").Text = "7"
            fnCtl(m, "value").Text = "sette"
            fnMembro(m, "bttSalva").PerformClick()
            Application.DoEvents()

            ' The new row's id is given by the form, so it is found again by the three values
            ' typed.
            Dim id As Long = CLng(db.fnExeScalar("select id from _list where nameList = '" & nome & "' and code = 7 and value = 'sette'"))
            Dim griglia As DataGridView = v.dgv.ndGriglia
            ' The new row must be current before Elimina, which deletes the current row.
            griglia.CurrentCell = fnRiga(griglia, id).Cells(griglia.Columns("value").Index)
            fnMembro(v, "mnu").btnElimina.PerformClick()
            Application.DoEvents()

            ' fnRiga returns Nothing once the row has left the grid.
            Assert.Null(fnRiga(griglia, id))
            Assert.Equal(0, CInt(db.fnExeScalar("select count(*) from _list where id = " & id)))
            v.Close()
        Finally
            ' The cleanup goes by nameList, so it still works when the id lookup above failed.
            db.fnExeNonQuery("delete from _list where nameList = '" & nome & "'")
            f.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The rule under the sync: the listing goes to the server, which answers what differs from its modelli; a modello
    ''' changed there comes again, one that the client alone has stays.
    ''' </summary>
    <Fact>
    Public Sub SincronizzaCartellaModelli_AChangedModelloComesAgain_TheClientsOwnStays()
        Dim f = fnAvvia(c, "prg", "prg")
        Dim nome As String = "prova" & RO.fnNewId() & ".doc"
        Dim src As String = IO.Path.Combine(IO.Path.GetTempPath(), "server" & porta.numero, "_clientUpdate", "modelliSrc", nome)
        Dim client As String = IO.Path.Combine(app.path, "modelli", nome)
        Dim proprio As String = IO.Path.Combine(app.path, "modelli", "proprio" & nome)
        Try
            IO.File.WriteAllText(src, "prima")
            IO.File.WriteAllText(proprio, "del client")
            ' The first sync copies "prima" to the client, while proprio exists only on the
            ' client.
            fnClick(f, "mnuSincronizzaCartellaModelli")
            IO.File.WriteAllText(src, "dopo")
            ' The source's write time is moved a minute ahead, so it clearly differs from the copy
            ' made by the first sync.
            IO.File.SetLastWriteTime(src, Now.AddMinutes(1))
            fnClick(f, "mnuSincronizzaCartellaModelli")

            Assert.Equal("dopo", IO.File.ReadAllText(client))
            ' The copy that comes again carries the source's write time, not the time of the copy.
            Assert.Equal(IO.File.GetLastWriteTime(src), IO.File.GetLastWriteTime(client))
            Assert.Equal("del client", IO.File.ReadAllText(proprio))
        Finally
            ' The server's copy is in modelli, a sibling of modelliSrc, which is reached through
            ' "..".
            For Each file In {src, IO.Path.Combine(IO.Path.GetDirectoryName(src), "..", "modelli", nome), client, proprio}
                IO.File.Delete(file)
            Next
            f.Close()
        End Try
    End Sub
End Class
