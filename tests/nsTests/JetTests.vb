Imports System.IO
Imports Xunit

''' <summary>
''' The client's Access files through ns on the Jet stand-in: the lookup lists of db.mdb and the layouts of Settings.mdb.
''' </summary>
Public Class JetTests
    ''' <summary>
    ''' Each call copies the database's .sql script into a new random temp folder, so writes never
    ''' carry over between tests. It returns that folder plus the bare database name, so the
    ''' returned path names the database with its .sql script beside it.
    ''' </summary>
    Private Function fnMdb(nome As String) As String
        Dim cartella As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(cartella)
        Dim src As String = Path.Combine(AppContext.BaseDirectory, "..", "..", "..", "..", "..", "008_nsRifiutiP", "src", nome & ".sql")
        File.Copy(src, Path.Combine(cartella, nome & ".sql"))
        Return Path.Combine(cartella, nome)
    End Function

    <Fact>
    Public Sub MdbDb_ReadsTheLookupListsOfTheClient()
        Dim mdb As New ns.nsDB.clsMdbDb(fnMdb("db.mdb"), True)
        Dim dt As DataTable = mdb.fnExeDT("Select id, cer, descrizioneCer from cer where cer = ""150101""")
        Assert.Equal(1, dt.Rows.Count)
        Assert.Contains("carta", CStr(dt.Rows(0)("descrizioneCer")).ToLower)
        ' The activity lookup is expected to hold 28 rows.
        Assert.Equal(28, mdb.fnExeDT("Select id, rda, codice, descrizione from attivitaImpiantiDestinazione").Rows.Count)
        Assert.Equal(2, mdb.fnExeDT("Select id, cap, comune, provincia, frazione from comuni where comune = 'venezia'").Rows.Count)
        ' lstTab is expected to have a key for each table that was read, such as comuni.
        Assert.True(mdb.lstTab.ContainsKey("comuni"))
    End Sub

    <Fact>
    Public Sub ParMdb_WritesALayoutAndUpdatesItOnTheSecondWrite()
        Dim par As New ns.clsParMdb(fnMdb("Settings.mdb"))
        ' The key is absent in a fresh copy, so the first read is expected to return Nothing.
        Assert.Null(par.ndRead("valore", "settings", "chiave", "frmVAziende.dgv"))
        par.ndWrite("valore", "settings", "chiave", "frmVAziende.dgv", New Byte() {1, 2, 3})
        ' The second, shorter write must replace the stored value rather than add a row, so the
        ' read gives back only the two bytes.
        par.ndWrite("valore", "settings", "chiave", "frmVAziende.dgv", New Byte() {4, 5})
        Assert.Equal(New Byte() {4, 5}, CType(par.ndRead("valore", "settings", "chiave", "frmVAziende.dgv"), Byte()))
    End Sub
End Class
