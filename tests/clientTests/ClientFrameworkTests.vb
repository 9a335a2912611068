Imports nsClient.modAvvio
Imports Xunit

<Collection("client")>
Public Class ClientFrameworkTests
    Private c As ClientFixture
    Public Sub New(c As ClientFixture)
        Me.c = c
        ' Other tests in the collection share the client state and may leave no one logged in. The
        ' login is repeated only when no user is set or its id is not positive, which is the same
        ' test fnLogin uses for success.
        If IsNothing(app.user) OrElse app.user.id <= 0 Then Assert.True(ClientFixture.fnLogin("Amministratore", "admin"))
    End Sub

    <Fact>
    Public Sub NewId_HandsOutABlockAndAsksForTheNextAfterIt()
        ' the ids of a block follow one another up to the server's counter; then a new block of 100 starts there
        Dim id As Long = RO.fnNewId()
        ' The server's counter holds the last id of the block the client took. For example, if the
        ' first call returns 351 and the counter reads 400, the loop expects 352 through 400.
        ' Handing out 400 ends the block, so the counter must then read 500.
        Dim contatore As Long = CLng(db.fnExeScalar("select id from _id"))
        ' A block spans at most 100 ids, so the first id cannot lie further below the counter than
        ' that.
        Assert.True(contatore - id <= 100)
        For atteso = id + 1 To contatore
            Assert.Equal(atteso, RO.fnNewId())
        Next
        Assert.Equal(contatore + 100, CLng(db.fnExeScalar("select id from _id")))
    End Sub

    <Fact>
    Public Sub CheckDB_CleanDatabaseReportsNothing_PlantedFaultsAreReported()
        Dim chk As New nsCheckDB.clsCheckDB(db)
        Assert.Equal("OK", chk.fnCheckName().ToString)
        Assert.Equal("OK", chk.fnCheckValue().ToString)

        ' The smallest _users id is reused as the id of a _list row, which creates an id present
        ' in two tables. The check must name that id.
        Dim idDoppio As Long = CLng(db.fnExeScalar("select min(id) from _users"))
        ' A fresh id from the server, so the planted aziende_sedi row clashes with no existing
        ' row. Its id_Padre is 99999999, and the check must report that value.
        Dim idOrfano As Long = RO.fnNewId()
        db.fnExeNonQuery("insert into _list (id, nameList, code, value) values (" & idDoppio & ", 'prova', 1, 'doppio')")
        db.fnExeNonQuery("insert into aziende_sedi (id, id_Padre, nRiga) values (" & idOrfano & ", 99999999, 0)")
        Try
            Dim ris As String = chk.fnCheckValue().ToString
            Assert.Contains(idDoppio.ToString, ris)
            Assert.Contains("99999999", ris)
        Finally
            ' Both planted rows are removed even when an assertion fails, so later tests and later
            ' runs find the clean database this test first expects.
            db.fnExeNonQuery("delete from _list where nameList = 'prova' and id = " & idDoppio)
            db.fnExeNonQuery("delete from aziende_sedi where id = " & idOrfano)
        End Try
    End Sub

    ''' <summary>
    ''' Naming the form and the grid makes the settings key "frmProva.dgvProva". The single column's
    ''' width is the layout that is saved and read back.
    ''' </summary>
    Private Function fnGriglia(larghezza As Integer) As nsControls.ndGrigliaMolti
        Dim frm As New Form With {.Name = "frmProva"}
        Dim g As New nsControls.ndGrigliaMolti With {.Name = "dgvProva"}
        frm.Controls.Add(g)
        g.Columns.Add("ragioneSociale", "Ragione sociale")
        g.Columns(0).Width = larghezza
        Return g
    End Function

    <Fact>
    Public Sub Settings_GridLayoutSavedAndLoaded_ForAUserOnTheServer_ForPrgInSettingsMdb()
        ' The widths differ for the two users (173 and 183), so a load that read the other user's
        ' layout would fail.
        For Each prg In {False, True}
            app.user.userName = If(prg, "prg", "Amministratore")
            Dim g = fnGriglia(173 + If(prg, 10, 0))
            Dim chiave As String = app.settings.getKey(g)
            Assert.Equal("frmProva.dgvProva", chiave)
            app.settings.save(chiave, g)
            ' The second grid starts at width 50, so only a real load can bring it to the saved
            ' width.
            Dim g2 = fnGriglia(50)
            app.settings.load(chiave, g2, False)
            Assert.Equal(173 + If(prg, 10, 0), g2.Columns(0).Width)
        Next
        ' app.user is shared with the other tests, so the user name is put back.
        app.user.userName = "Amministratore"
        ' Only userName changed, not app.user.id. A second row under this id would mean the prg
        ' layout went to the server's _Settings table. Exactly one row also shows that repeated
        ' saves replace the row.
        Assert.Equal(1, CInt(db.fnExeScalar("select count(*) from _Settings where chiave = 'frmProva.dgvProva' and id_users = " & app.user.id)))
    End Sub
End Class
