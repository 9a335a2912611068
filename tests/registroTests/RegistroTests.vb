Imports System.Data.SqlClient
Imports System.IO
Imports nsRifiutiP
Imports Xunit
Imports nsClient.modAvvio

''' <summary>
''' Printing the carico/scarico register (frmVCaricoScarico, "Stampa registro C/S") and cancelling a print
''' (Amministrazione, Annulla stampa registro), behind the expiry check, on the real server and the Office stand-in.
''' Numbers are given to every operation still unnumbered, so each test first prints what others left unnumbered,
''' then checks the numbers that follow.
''' </summary>
<Collection("client")>
Public Class RegistroTests
    ''' <summary>
    ''' The one RegistroFixture of the "client" collection, handed in by xUnit: every test here
    ''' drives the same server, client session and print folder, and tests of one collection run one
    ''' after another.
    ''' </summary>
    Private c As RegistroFixture
    Public Sub New(c As RegistroFixture)
        Me.c = c
    End Sub

    ''' <summary>Stampa registro C/S: the dialog set by imposta, Stampa clicked (then closed if it stays open); the files printed.</summary>
    Private Function fnStampaRegistro(Optional imposta As Action(Of Form) = Nothing) As List(Of String)
        ' fnRegistro and fnStampe come from the shared test code. The handler takes only a
        ' frmStampaRegCS, and fnPoi defers its steps until the handler has returned, so imposta
        ' fills the fields before Stampa is clicked.
        Dim v = fnRegistro(c)
        Return fnStampe(c, Sub() fnConDialoghi(Sub() fnVoce(v, "Stampa registro C/S").PerformClick(),
                                               Function(f) TypeOf f Is frmStampaRegCS AndAlso fnPoi(f, Sub()
                                                                                                         If Not IsNothing(imposta) Then imposta(f)
                                                                                                         fnVoce(f, "btnStampa").PerformClick()
                                                                                                         ' Closing a dialog that stayed open ends its modal
                                                                                                         ' loop, so the menu click and fnConDialoghi can
                                                                                                         ' return. A dialog that Stampa already disposed is
                                                                                                         ' left alone.
                                                                                                         If Not f.IsDisposed Then f.Close()
                                                                                                     End Sub)))
    End Function

    ''' <summary>The operations of this year that others left unnumbered are printed first; the last number given.</summary>
    Private Function fnUltimoNumero() As Integer
        ' Counts this year's operations that have no register number. Such rows would take numbers
        ' in the print a test triggers, so they are printed first. Example: with 2 unnumbered rows
        ' and 40 as the highest number, that print numbers them 41 and 42, and this returns 42.
        Dim anno As New SqlCommand("select count(*) from formulari where nRegistrazione is null and dataRegistrazione between @da and @a")
        anno.Parameters.Add("@da", SqlDbType.DateTime).Value = New Date(Now.Year, 1, 1)
        anno.Parameters.Add("@a", SqlDbType.DateTime).Value = New Date(Now.Year, 12, 31)
        If CInt(db.fnExeScalar(anno)) > 0 Then fnStampaRegistro()
        ' The same command, with its @da and @a parameters, is reused to read the highest number
        ' of the year. The tests expect their new operations to take the numbers right after it.
        anno.CommandText = "select max(nRegistrazione) from formulari where dataRegistrazione between @da and @a"
        anno.Connection = Nothing
        ' With no numbered row this year, max gives NULL, read here as 0, so the first new
        ' operation expects number 1.
        Return CInt(ns._object.nvl(db.fnExeScalar(anno), 0))
    End Function

    ''' <summary>The numbered operations: id and number.</summary>
    Private Function fnNumerate() As Dictionary(Of Long, Integer)
        ' A snapshot of every numbered operation of any year, keyed by id, so a test can check
        ' that a print renumbers none of them.
        Return db.fnExeDT("select id, nRegistrazione from formulari where nRegistrazione is not null").Rows.Cast(Of DataRow).ToDictionary(Function(r) CLng(r("id")), Function(r) CInt(r("nRegistrazione")))
    End Function

    ''' <summary>An operation written with SQL (a date the server refuses once later ones are printed).</summary>
    Private Function fnInserisci(tipoRecord As Integer, data As Date, cer As String, kg As Decimal) As Long
        ' Writes the row directly with SQL, past the server's checks, so a test can place an
        ' operation on a date the client would not accept. RO.fnNewId supplies the id.
        Dim id = RO.fnNewId()
        Dim cm As New SqlCommand("insert into formulari (id, tipoRecord, dataRegistrazione, dataFormulario, nFormulario, cer, descrizioneCer, statoFisico, quantitaKg, scaricatoCompletamente, codAttivitaDest) " &
                                 "values (@id, @tipoRecord, @data, @data, @fir, @cer, 'rifiuto di prova', 2, @kg, 0, 'R13')")
        cm.Parameters.AddWithValue("@id", id)
        cm.Parameters.AddWithValue("@tipoRecord", tipoRecord)
        cm.Parameters.AddWithValue("@data", data)
        ' Only a scarico (tipoRecord 2) gets a formulario number, built from its id so that it is
        ' unique: id 7001 gives FIR7001. A carico gets an empty one.
        cm.Parameters.AddWithValue("@fir", If(tipoRecord = 2, "FIR" & id, ""))
        cm.Parameters.AddWithValue("@cer", cer)
        cm.Parameters.AddWithValue("@kg", kg)
        db.fnExeNonQuery(cm)
        Return id
    End Function

    Private Function fnNumero(id As Long) As Object
        ' The register number of one operation, which is DBNull while it has none; the tests check
        ' that with IsDBNull.
        Return db.fnExeScalar("select nRegistrazione from formulari where id = " & id)
    End Function

    ''' <summary>The rows of the merged register (the table of the printed document).</summary>
    Private Function fnRighe(stampe As List(Of String)) As List(Of String())
        ' Assert.Single fails unless the print produced exactly one file. Table rows are the lines
        ' that contain a | and are not # directives; each becomes its array of cells, in document
        ' order.
        Dim testo = File.ReadAllText(Assert.Single(stampe))
        Return testo.Split({vbLf}, StringSplitOptions.None).Where(Function(r) r.Contains("|") AndAlso Not r.StartsWith("#")).Select(Function(r) r.Split("|"c)).ToList
    End Function

    <Fact>
    Public Sub NuoveOperazioni_NumberedInOrder_ScaricoLinkedToTheFirstCarico_OneEntryEachInThePrint()
        Dim cer = fnCer()
        Try
            ' fnUltimoNumero numbers any leftovers first, so n is the number just before this
            ' test's three operations.
            Dim n = fnUltimoNumero()
            Dim prima = fnNumerate()
            Dim a = fnCarico(c, cer, "100")
            Dim b = fnCarico(c, cer, "200")
            Dim s = fnScarico(c, cer, "100")
            Dim stampe = fnStampaRegistro()
            Assert.Empty(messaggi)
            ' Numbers follow the order of entry: with n = 40, a, b and s get 41, 42 and 43.
            Assert.Equal({n + 1, n + 2, n + 3}, {a, b, s}.Select(Function(id) CInt(fnNumero(id))))
            ' the operations numbered before keep their numbers
            Assert.Equal(prima, fnNumerate().Where(Function(kv) prima.ContainsKey(kv.Key)).ToDictionary(Function(kv) kv.Key, Function(kv) kv.Value))
            ' The 100 kg scarico draws on a alone, the first carico, for the full 100 kg. So there
            ' is one link row, a is fully discharged, b is untouched, and the scarico's
            ' stringaCarico holds a's number.
            Dim link = db.fnExeDR("select * from formulari_scarichi where id_formulari__S = " & s)
            Assert.Equal(a, CLng(link("id_Padre")))
            Assert.Equal(100D, CDec(link("quantitaKg__S")))
            Assert.Equal(1, CInt(db.fnExeScalar("select count(*) from formulari_scarichi where id_formulari__S = " & s)))
            Assert.True(CBool(db.fnExeScalar("select scaricatoCompletamente from formulari where id = " & a)))
            Assert.False(CBool(db.fnExeScalar("select scaricatoCompletamente from formulari where id = " & b)))
            Assert.Equal(CStr(n + 1), db.fnExeScalar("select stringaCarico from formulari where id = " & s))

            ' The columns of a printed row checked here: 0 marks a carico, 1 a scarico, 2 holds
            ' the number, 4 the formulario, 6 the CER, and 23 the carico number the scarico drew
            ' on. With n = 40, the scarico row reads 41 in column 23.
            Dim righe = fnRighe(stampe)
            Assert.Equal({CStr(n + 1), CStr(n + 2), CStr(n + 3)}, righe.Select(Function(r) r(2)))
            Assert.Equal({"X", "X", ""}, righe.Select(Function(r) r(0)))
            Assert.Equal({"", "", "X"}, righe.Select(Function(r) r(1)))
            Assert.All(righe, Sub(r) Assert.Equal(cer, r(6)))
            Assert.Equal("FIR" & s, righe(2)(4))
            Assert.Equal(CStr(n + 1), righe(2)(23))
        Finally
            ' Runs whether or not an assertion above failed, with this test's CER.
            fnPulisci(cer)
        End Try
    End Sub

    ''' <summary>
    ''' A scarico split across two carichi charges each what its link took: the stock shown for the next scarico is the
    ''' second carico's remainder, and the next print covers that scarico with it.
    ''' </summary>
    <Fact>
    Public Sub NuoveOperazioni_AScaricoSplitAcrossTwoCarichi_TheNextScaricoDrawsOnTheRemainder()
        Dim cer = fnCer()
        Try
            ' Only the printing of leftovers matters here; the returned number is not needed.
            fnUltimoNumero()
            fnCarico(c, cer, "200")
            Dim b = fnCarico(c, cer, "500")
            ' The 600 kg take all 200 kg of the first carico and 400 kg of b, which leaves 100 kg
            ' on b.
            Dim s = fnScarico(c, cer, "600")
            fnStampaRegistro()
            Assert.Empty(messaggi)
            Assert.Equal(400D, CDec(db.fnExeScalar("select quantitaKg__S from formulari_scarichi where id_Padre = " & b & " and id_formulari__S = " & s)))

            Dim m = fnNuovoScarico(c, cer, "50")
            ' The expected text is built with the format #,0.#### and a Kg suffix, so the
            ' comparison follows the current culture's digit grouping.
            Assert.Equal((50).ToString("#,0.####") & " Kg", fnCtl(Of Label)(m, "lblGiacenza").Text)
            fnSalva(m)
            Assert.Empty(messaggi)
            fnStampaRegistro()
            Assert.Empty(messaggi)
            ' m.s.dati.id is the new scarico's id. Its single link is expected on b, for 50 kg.
            Dim link = db.fnExeDR("select * from formulari_scarichi where id_formulari__S = " & m.s.dati.id)
            Assert.Equal(b, CLng(link("id_Padre")))
            Assert.Equal(50D, CDec(link("quantitaKg__S")))
        Finally
            fnPulisci(cer)
        End Try
    End Sub

    <Fact>
    Public Sub NuoveOperazioni_ScaricoBeyondTheCarichi_RolledBackWithNoNumber()
        Dim cer = fnCer()
        Try
            fnUltimoNumero()
            Dim a = fnCarico(c, cer, "100")
            ' 150 kg against a single carico of 100 kg leaves 50 kg uncovered, which the one
            ' message reports.
            Dim s = fnScarico(c, cer, "150")
            Dim stampe = fnStampaRegistro()
            Assert.Contains("Restano 50", Assert.Single(messaggi))
            ' The whole print is undone: there is no file, neither operation has a number, there
            ' is no link, and a is not marked discharged.
            Assert.Empty(stampe)
            Assert.True(IsDBNull(fnNumero(a)))
            Assert.True(IsDBNull(fnNumero(s)))
            Assert.Equal(0, CInt(db.fnExeScalar("select count(*) from formulari_scarichi where id_formulari__S = " & s)))
            Assert.False(CBool(db.fnExeScalar("select scaricatoCompletamente from formulari where id = " & a)))
        Finally
            fnPulisci(cer)
        End Try
    End Sub

    <Fact>
    Public Sub StampaNuovamente_TheRangeReprintedWithTheSameNumbers_InBassoTwoBlankRowsFirst()
        Dim cer = fnCer()
        Try
            fnUltimoNumero()
            Dim a = fnCarico(c, cer, "100")
            Dim s = fnScarico(c, cer, "40")
            fnStampaRegistro()
            ' The name ns_ keeps this local clear of the ns namespace used in this file, since VB
            ' names ignore case.
            Dim na = CInt(fnNumero(a)), ns_ = CInt(fnNumero(s))
            ' The second print covers the range from a's number to s's number, with optBasso set.
            ' It must neither renumber nor link anything again.
            Dim stampe = fnStampaRegistro(Sub(f)
                                              fnCtl(Of RadioButton)(f, "optDaA").Checked = True
                                              fnDigita(f, "daN", CStr(na))
                                              fnDigita(f, "aN", CStr(ns_))
                                              fnCtl(Of RadioButton)(f, "optBasso").Checked = True
                                          End Sub)
            Assert.Empty(messaggi)
            Assert.Equal({na, ns_}, {a, s}.Select(Function(id) CInt(fnNumero(id))))
            Assert.Equal(1, CInt(db.fnExeScalar("select count(*) from formulari_scarichi where id_formulari__S = " & s)))
            Dim righe = fnRighe(stampe)
            ' The reprint starts with two rows that have no number, then a and s. The file holds
            ' exactly two #row directives that mention wdColorWhite.
            Assert.Equal({"", "", CStr(na), CStr(ns_)}, righe.Select(Function(r) r(2)))
            Dim testo = File.ReadAllText(stampe(0))
            Assert.Equal(2, testo.Split({vbLf}, StringSplitOptions.None).Count(Function(r) r.StartsWith("#row") AndAlso r.Contains("wdColorWhite")))
        Finally
            fnPulisci(cer)
        End Try
    End Sub

    <Fact>
    Public Sub AnnullaStampa_FromTheSecondNumber_LeavesOnlyTheFirst()
        Dim cer = fnCer()
        Try
            ' With n = 40, the print gives a 41, b 42 and s 43.
            Dim n = fnUltimoNumero()
            Dim a = fnCarico(c, cer, "100")
            Dim b = fnCarico(c, cer, "200")
            Dim s = fnScarico(c, cer, "100")
            fnStampaRegistro()
            Assert.Equal(n + 3, CInt(fnNumero(s)))
            Dim anno As String = Nothing
            ' The single Yes in risposte answers the first message box the click opens. The anno
            ' field's text is kept so the test can check that the dialog opens on this year.
            fnConDialoghi(Sub() fnVoce(c.avvio, "btnAnnullaStampaRegistro").PerformClick(), {DialogResult.Yes},
                          Function(f) TypeOf f Is frmAnnullaStampaRegCS AndAlso fnPoi(f, Sub()
                                                                                            anno = fnCtl(Of Control)(f, "anno").Text
                                                                                            ' Cancelling from n + 2 takes away the numbers of b
                                                                                            ' and s and keeps a's.
                                                                                            fnDigita(f, "daN", CStr(n + 2))
                                                                                            fnVoce(f, "btnAnnullaStampa").PerformClick()
                                                                                        End Sub))
            Assert.Equal(CStr(Now.Year), anno)
            Assert.Single(messaggi)
            ' With the scarico's number gone, its link to a, a's discharged flag and its
            ' stringaCarico are reset as well.
            Assert.Equal(n + 1, CInt(fnNumero(a)))
            Assert.True(IsDBNull(fnNumero(b)))
            Assert.True(IsDBNull(fnNumero(s)))
            Assert.Equal(0, CInt(db.fnExeScalar("select count(*) from formulari_scarichi where id_formulari__S = " & s)))
            Assert.False(CBool(db.fnExeScalar("select scaricatoCompletamente from formulari where id = " & a)))
            Assert.Equal("", db.fnExeScalar("select stringaCarico from formulari where id = " & s))
        Finally
            fnPulisci(cer)
        End Try
    End Sub

    <Fact>
    Public Sub NuoveOperazioni_AnOpenCaricoDatedAfterFinoAl_IsNeitherNumberedNorLinked()
        ' "fino al" yesterday needs yesterday in this year
        If Now.DayOfYear = 1 Then Return
        Dim cer = fnCer()
        Try
            fnUltimoNumero()
            ' x and y are written by SQL with yesterday's date, while z is entered through the
            ' client and is expected to fall after fino al.
            Dim ieri = Now.Date.AddDays(-1)
            Dim x = fnInserisci(1, ieri, cer, 300)
            Dim y = fnInserisci(2, ieri, cer, 100)
            Dim z = fnCarico(c, cer, "500")
            ' fino al is typed as dd/MM/yyyy, so the print covers only operations up to yesterday.
            fnStampaRegistro(Sub(f) fnDigita(f, "finoAl", ieri.ToString("dd/MM/yyyy")))
            Assert.Empty(messaggi)
            ' x and y take consecutive numbers and y is linked to x, even though z's 500 kg could
            ' also cover y's 100 kg. z gets no number and no link.
            Assert.Equal(CInt(fnNumero(x)) + 1, CInt(fnNumero(y)))
            Assert.True(IsDBNull(fnNumero(z)))
            Assert.Equal(x, CLng(db.fnExeScalar("select id_Padre from formulari_scarichi where id_formulari__S = " & y)))
            Assert.Equal(0, CInt(db.fnExeScalar("select count(*) from formulari_scarichi where id_Padre = " & z)))
        Finally
            fnPulisci(cer)
        End Try
    End Sub

    <Fact>
    Public Sub NuoveOperazioni_RefusedWhileThePreviousYearHasUnnumberedOperations()
        Dim cer = fnCer()
        Try
            ' An unnumbered carico on the last day of last year, written by SQL. fnUltimoNumero is
            ' not called in this test.
            fnInserisci(1, New Date(Now.Year - 1, 12, 31), cer, 10)
            Dim anno As String = Nothing
            fnStampaRegistro(Sub(f)
                                 ' The dialog's year field is read before the test changes it. It
                                 ' is expected to open on last year, which still has unnumbered
                                 ' operations.
                                 anno = fnCtl(Of Control)(f, "anno").Text
                                 fnDigita(f, "anno", CStr(Now.Year))
                                 fnDigita(f, "finoAl", Now.Date.ToString("dd/MM/yyyy"))
                             End Sub)
            Assert.Equal(CStr(Now.Year - 1), anno)
            ' Asking for this year is refused with a single message, and no operation with this
            ' CER is numbered.
            Assert.Contains("anni precedenti non ancora stampate", Assert.Single(messaggi))
            Assert.Equal(0, CInt(fnValore("select count(*) from formulari where cer = @cer and nRegistrazione is not null", cer)))
        Finally
            fnPulisci(cer)
        End Try
    End Sub
End Class
