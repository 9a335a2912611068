Imports ns.nsDB
Imports nsControls

''' <summary>Le regole di associazione su cui poggiano i form di modifica (frmModelloMod).</summary>
Public Class BindingTests

    ''' <summary>Record "formulari" con una tabella figlia "ddt_articoli" di due righe.</summary>
    Private Shared Function fnDati(ByRef figli As clsDati) As clsDati
        ' The parent table has one row. Its cer is DBNull, so
        ' obbligatorioVuotoEBloccoSonoSegnalati starts from an empty field. Its flg is True, so
        ' the checkbox starts out Checked.
        Dim dt As New DataTable("formulari")
        dt.Columns.Add("id", GetType(Long))
        dt.Columns.Add("created", GetType(Boolean))
        dt.Columns.Add("quantitaKg", GetType(Decimal))
        dt.Columns.Add("dataRegistrazione", GetType(Date))
        dt.Columns.Add("cer", GetType(String))
        dt.Columns.Add("flg", GetType(Boolean))
        ' The parent clsDati gets Nothing as its second argument, while the child set at 208 gets
        ' dati there. The single DataRow is added to lstRecord, and every test binds to that row.
        Dim dati As New clsDati("formulari", Nothing, New clsDatiGestDT(dt))
        Dim dr As DataRow = dt.NewRow
        dr("id") = 7 : dr("created") = False : dr("quantitaKg") = 12.5D : dr("dataRegistrazione") = #3/5/2021# : dr("cer") = DBNull.Value : dr("flg") = True
        dati.lstRecord.Add(dr)

        Dim dtF As New DataTable("ddt_articoli")
        dtF.Columns.Add("id", GetType(Long))
        dtF.Columns.Add("id_Padre", GetType(Long))
        dtF.Columns.Add("nRiga", GetType(Integer))
        dtF.Columns.Add("created", GetType(Boolean))
        dtF.Columns.Add("deleted", GetType(Boolean))
        dtF.Columns.Add("articolo", GetType(String))
        dtF.Columns.Add("quantita", GetType(Decimal))
        Dim gest As New clsDatiGestDT(dtF)
        ' The evGetNewId handler increments before it assigns, so rows created through this gest
        ' get ids 101, 102 and so on. These never clash with the existing child ids 50 and 51.
        Dim nextId As Long = 100
        AddHandler gest.evGetNewId, Sub(ByRef newId As Long)
                                        nextId += 1
                                        newId = nextId
                                    End Sub
        figli = New clsDati("ddt_articoli", dati, gest)
        For i As Integer = 0 To 1
            Dim r As DataRow = dtF.NewRow
            ' The child rows get ids 50 and 51, and id_Padre 7 matches the parent id. Their
            ' quantita values are 1 and 2. The external error in
            ' grigliaMoltiScriveNellaTabellaFiglia refers to id 50.
            r("id") = 50 + i : r("id_Padre") = 7 : r("nRiga") = i : r("created") = False : r("deleted") = False
            r("articolo") = "art" & i : r("quantita") = i + 1
            figli.lstRecord.Add(r)
        Next
        ' The key "ddt_articoli" is the same string used as the Name of the ndGrigliaMolti in
        ' grigliaMoltiScriveNellaTabellaFiglia.
        dati.lstTabelleMolti.Add("ddt_articoli", figli)
        Return dati
    End Function

    ''' <summary>
    ''' ndAggAutomatico stays False while the control is bound and given its initial values, so the
    ''' setup is not counted as an edit. That is why campoMostraEScriveLaColonna finds zero change
    ''' events and isModified False. It is turned back on at the end so later edits write to the
    ''' record. senzaAggAutomaticoNonScrive binds without this step, and there setDataValue leaves
    ''' the record alone.
    ''' </summary>
    Private Shared Sub fnAssocia(ByVal ctl As iCtlAssociatoSingoloCampo, ByVal dati As clsDati)
        ctl.fnInitialize(dati, New clsDatiInfo)
        ctl.ndAggAutomatico = False
        ctl.fnAssocia(dati, dati.nomeTabella, 0, -1)
        ctl.setValoriIniziali()
        ctl.fnRimuoviBlocco(enTipoBlocco.tutti)
        ctl.fnAggiornaAspetto(enAggiornaAspetto.none)
        ctl.ndAggAutomatico = True
    End Sub

    <Fact>
    Public Sub campoMostraEScriveLaColonna()
        Dim figli As clsDati = Nothing
        Dim dati As clsDati = fnDati(figli)
        Dim q As New ndTextBox With {.Name = "quantitaKg"}
        Dim d As New ndTextBox With {.Name = "dataRegistrazione"}
        Dim c As New ndCheckBox With {.Name = "flg"}
        Dim cambi As Integer = 0
        AddHandler q.evDataValueChanged, Sub(s, e) cambi += 1
        fnAssocia(q, dati) : fnAssocia(d, dati) : fnAssocia(c, dati)

        ' The expected texts assume Italian-style formatting. 12.5 appears as "12,5". The VB
        ' literal #3/5/2021# is 5 March and appears as "05/03/2021".
        Assert.Equal("12,5", q.Text)
        Assert.Equal("05/03/2021", d.Text)
        Assert.Equal(CheckState.Checked, c.value)
        Assert.False(q.isModified)
        Assert.Equal(0, cambi)

        ' The dot is read as a thousands separator and the comma as the decimal mark, so
        ' "1.234,75" becomes 1234.75. This single edit raises the change count from 0 to 1.
        q.Text = "1.234,75"
        Assert.Equal(1234.75D, dati("quantitaKg"))
        Assert.Equal(1, cambi)
        Assert.True(q.isModified)
        ' "1/2/2024" is read day first, as 1 February, which is the VB literal #2/1/2024#.
        d.Text = "1/2/2024"
        Assert.Equal(#2/1/2024#, dati("dataRegistrazione"))
        c.value = CheckState.Unchecked
        Assert.Equal(False, dati("flg"))

        ' Empty text is written as DBNull, not as zero. The same DBNull is returned by
        ' ndDataValue.
        q.Text = ""
        Assert.True(IsDBNull(dati("quantitaKg")))
        Assert.True(IsDBNull(q.ndDataValue))

        ' un testo non numerico è un errore bloccante e non tocca il record
        q.Text = "abc"
        Assert.Equal(enTipoErrore.ERR_ERRORE, q.getErr.tipo)
        Assert.True(IsDBNull(dati("quantitaKg")))
        q.Text = "3"
        Assert.Equal(enTipoErrore.nessuno, q.getErr.tipo)
        Assert.Equal(3D, dati("quantitaKg"))

        ' setDataValue converte nel tipo della colonna
        q.setDataValue(8L)
        ' The Long 8 is stored as Decimal 8D, and the text shows no decimal part.
        Assert.Equal(8D, dati("quantitaKg"))
        Assert.Equal("8", q.Text)
    End Sub

    <Fact>
    Public Sub senzaAggAutomaticoNonScrive()
        Dim figli As clsDati = Nothing
        Dim dati As clsDati = fnDati(figli)
        Dim q As New ndTextBox With {.Name = "quantitaKg"}
        ' The info argument here is Nothing, and neither setValoriIniziali nor a change of
        ' ndAggAutomatico follows. After setDataValue(99) the record still holds 12.5 and no
        ' change event fires.
        q.fnInitialize(dati, Nothing)
        q.fnAssocia(dati, "formulari", 0, -1)
        Dim cambi As Integer = 0
        AddHandler q.evDataValueChanged, Sub(s, e) cambi += 1
        q.setDataValue(99)
        Assert.Equal(12.5D, dati("quantitaKg"))
        Assert.Equal(0, cambi)
    End Sub

    <Fact>
    Public Sub obbligatorioVuotoEBloccoSonoSegnalati()
        Dim figli As clsDati = Nothing
        Dim dati As clsDati = fnDati(figli)
        Dim cer As New ndTextBox With {.Name = "cer"}
        fnAssocia(cer, dati)
        Assert.Equal(enTipoErrore.nessuno, cer.getErr.tipo)
        ' Marking the field obligatory while its value is DBNull makes the error bloccante at
        ' once. Typing a code then clears it.
        cer.ndObbligatorio = True
        Assert.Equal(enTipoErrore.bloccante, cer.getErr.tipo)
        cer.Text = "150101"
        Assert.Equal(enTipoErrore.nessuno, cer.getErr.tipo)

        ' errore del server: esterno, tolto da fnClearErr
        cer.setErr(New clsErrore(enTipoErrore.esterno, "CER non valido"))
        Assert.Equal(enTipoErrore.esterno, cer.getErr.tipo)
        cer.fnClearErr()
        Assert.Equal(enTipoErrore.nessuno, cer.getErr.tipo)

        ' blocco: il motivo è nello stato e viene mostrato all'ingresso nel campo
        Dim msg As String = Nothing
        cer.ndVisualizzaMessaggio = Sub(t) msg = t
        cer.fnAggiungiBlocco(enTipoBlocco.sistema, "premere il pulsante")
        Assert.Equal(1, cer.ndStato.lstBlocchi.Count)
        ' The block message appears when focus enters the field, so a shown form is needed. Focus
        ' goes to altro first so that cer.Focus() is a real entry, and DoEvents lets the focus
        ' events run before the form closes.
        Using f As New Form
            Dim altro As New TextBox
            f.Controls.Add(altro)
            f.Controls.Add(cer)
            f.Show()
            altro.Focus()
            cer.Focus()
            Application.DoEvents()
            f.Close()
        End Using
        Assert.Equal("premere il pulsante", msg)
        cer.fnAggiungiBlocco(enTipoBlocco.readOnly, "sola lettura")
        ' Removing only the sistema block leaves the readOnly one, so one block remains. Removing
        ' tutti then empties the list.
        cer.fnRimuoviBlocco(enTipoBlocco.sistema)
        Assert.Equal(1, cer.ndStato.lstBlocchi.Count)
        cer.fnRimuoviBlocco(enTipoBlocco.tutti)
        Assert.Equal(0, cer.ndStato.lstBlocchi.Count)
    End Sub

    <Fact>
    Public Sub grigliaMoltiScriveNellaTabellaFiglia()
        Dim figli As clsDati = Nothing
        Dim dati As clsDati = fnDati(figli)
        Using f As New Form
            Dim g As New ndGrigliaMolti With {.Name = "ddt_articoli"}
            f.Controls.Add(g)
            g.fnAddColumn("articolo", "Articolo")
            g.fnAddColumn("quantita", "Q.tà")
            g.fnInitialize(dati, New clsDatiInfo)
            g.ndAggAutomatico = False
            g.fnAssocia(dati, New clsDatiInfo)
            g.setValoriIniziali()
            g.ndAggAutomatico = True
            f.Show()

            ' Rows.Count includes the empty new row, so two child records give three grid rows.
            Assert.Equal(2, g.Rows.Count - 1) ' più la riga nuova
            Assert.Equal("art1", g.Rows(1).Cells("articolo").Value)
            Assert.False(g.isModified)

            ' The comma decimal "2,5" goes into the second child record as 2.5 and marks the grid
            ' as modified.
            g.Rows(1).Cells("quantita").Value = "2,5"
            Assert.Equal(2.5D, figli.record(1)("quantita"))
            Assert.True(g.isModified)

            ' Non-numeric text in a cell is a blocking error. A valid value in the same cell
            ' clears it.
            g.Rows(0).Cells("quantita").Value = "x"
            Assert.Equal(enTipoErrore.bloccante, g.getErr.tipo)
            g.Rows(0).Cells("quantita").Value = "4"
            Assert.Equal(enTipoErrore.nessuno, g.getErr.tipo)

            ' una riga aggiunta diventa una riga nuova della tabella figlia
            Dim i As Integer = g.Rows.Add()
            ' Filling a cell of the added row appends a third child record. Its id_Padre is copied
            ' from the parent id 7.
            g.Rows(i).Cells("articolo").Value = "nuovo"
            Assert.Equal(3, figli.lstRecord.Count)
            Assert.Equal("nuovo", figli.record(2)("articolo"))
            Assert.Equal(7L, figli.record(2)("id_Padre"))

            ' errori del server sulle righe
            Dim lst As New clsLstErrori
            ' 50 is the id of the first child row built in fnDati.
            lst.Add(50, "articolo", "obbligatorio")
            g.setErrEsterni(lst, False)
            Assert.Equal(enTipoErrore.esterno, g.getErr.tipo)
            g.fnClearErr()
            Assert.Equal(enTipoErrore.nessuno, g.getErr.tipo)

            ' larghezze colonne come impostazioni
            g.Columns("articolo").Width = 123
            ' The settings are taken with the articolo column at width 123. After the width
            ' changes to 50, applying them restores 123.
            Dim b As Byte() = g.get_settings(False)
            g.Columns("articolo").Width = 50
            g.set_settings(False, b)
            Assert.Equal(123, g.Columns("articolo").Width)
            g.set_settings(True, DBNull.Value)
            f.Close()
        End Using
    End Sub

    <Fact>
    Public Sub comboSalvaIdEMostraDescrizione()
        Dim figli As clsDati = Nothing
        Dim dati As clsDati = fnDati(figli)
        Dim lista As New clsListaProva
        Dim cb As New ndComboBox With {.Name = "cer"}
        cb.setList(lista, True, "descr", New ns.clsFilter(ns.ndEnum.enFilterType.diversoVal, "id", "C"), Nothing, "descr desc", False, False)
        fnAssocia(cb, dati)
        ' The combo stores the id "A" in cer, not the description "alfa".
        cb.setDataValue("A")
        Assert.Equal("A", dati("cer"))
        Dim t As New ndTextBox With {.Name = "cer"}
        t.setList(lista, True, "descr", Nothing, Nothing, False)
        fnAssocia(t, dati)
        ' A textbox on the same list shows the description for the stored id. Typing a description
        ' stores its id ("beta" gives "B"). "zeta" is not in the list, so it is a blocking error
        ' and cer keeps "B".
        Assert.Equal("alfa", t.Text)
        t.Text = "beta"
        Assert.Equal("B", dati("cer"))
        t.Text = "zeta"
        Assert.Equal(enTipoErrore.bloccante, t.getErr.tipo)
        Assert.Equal("B", dati("cer"))
        ' fnFind on id "B" returns exactly one row of the list.
        Assert.Equal(1, lista.fnFind("id", "B").Length)
    End Sub

    ''' <summary>
    ''' The list's fnCarica returns three fixed id/description rows. The base constructor gets two
    ''' empty strings.
    ''' </summary>
    Private Class clsListaProva
        Inherits clsSourceControlList
        Public Sub New()
            MyBase.New("", "")
        End Sub
        Protected Overrides Function fnCarica() As DataTable
            Dim dt As New DataTable
            dt.Columns.Add("id", GetType(String))
            dt.Columns.Add("descr", GetType(String))
            dt.Rows.Add("A", "alfa")
            dt.Rows.Add("B", "beta")
            dt.Rows.Add("C", "gamma")
            Return dt
        End Function
    End Class
End Class
