' Prints a register of formulari records for one year. The form keeps a single-row DataTable
' handed to four input controls. The print button either assigns registration numbers to
' unnumbered records up to a chosen date, or takes an explicit number range. Numbering runs in one
' transaction that also matches each type-2 record against open type-0/1 records with the same
' cer, writing link rows to formulari_scarichi and a stringaCarico summary. The selected rows are
' pasted into a copy of an Excel template, which feeds a Word catalog mail merge; the starting
' position sets the first pasted row and which Word table rows are blanked.
Imports ns.nsDB
Imports System.Data.SqlClient
Imports nsControls
Imports nsClient.modAvvio

Imports ns

Imports ns.nsOffice
Imports System.IO
Imports Microsoft.Office.Interop.Word

Public Class frmStampaRegCS
  ''' <summary>
  ''' Single-row table shared by the load handler and btnStampa_Click: the click handler reads anno,
  ''' finoAl, daN and aN from dt.Rows(0), the same row handed to the four controls at load.
  ''' </summary>
  Dim dt As New DataTable

  ''' <summary>
  ''' Columns are added before NewRow is called, because a new row takes its schema from the columns
  ''' present at that moment.
  ''' </summary>
  Private Sub frmDownload_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
    'Preparo dt che conterrà i dati
    dt.Columns.Add("anno", GetType(Integer))
    dt.Columns.Add("finoAl", GetType(Date))
    dt.Columns.Add("daN", GetType(Integer))
    dt.Columns.Add("aN", GetType(Integer))
    Dim dr As DataRow = dt.NewRow
    'attribuisco dei valori iniziali. l'anno di default è il precedente se ci sono dei formulari dell'anno precedente senza nRegistrazione.
    'Questo servirà in questo modo a stimolare la stampa dell'anno precedente.
    Dim cm As SqlCommand
    ' A positive count makes last year the default. If the current year is Y and any record dated
    ' in Y-1 has no number, anno becomes Y-1 and finoAl becomes 31 December of Y-1; otherwise anno
    ' is Y and finoAl is today.
    cm = New SqlCommand("Select count(*) from formulari where nRegistrazione is null and dataRegistrazione between @da and @a")
    cm.Parameters.Add("@da", SqlDbType.DateTime).Value = New Date(Now.Year - 1, 1, 1)
    cm.Parameters.Add("@a", SqlDbType.DateTime).Value = New Date(Now.Year - 1, 12, 31)
    If db.fnExeScalar(cm) > 0 Then
      dr("anno") = Now.Year - 1
      dr("finoAl") = New Date(Now.Year - 1, 12, 31)
    Else
      dr("anno") = Now.Year
      dr("finoAl") = Now.Date
    End If
    ' The default range 1 to 99999 covers a whole year for the range option unless the user
    ' narrows it.
    dr("daN") = 1
    dr("aN") = 99999
    dt.Rows.Add(dr)

    ' All four controls share one clsDati whose record list holds row 0, and each control goes
    ' through the same sequence of calls in the same order.
    Dim dati As clsDati = New clsDati("stampa", Nothing)
    dati.lstRecord.Add(dt.Rows(0))

    anno.fnInitialize(dati, Nothing)
    anno.fnAssocia(dati, "stampa", 0, -1)
    anno.setValoriIniziali()
    anno.ndObbligatorio = True
    anno.ndAggAutomatico = True
    anno.fnAggiornaAspetto(enAggiornaAspetto.tutto)

    finoAl.fnInitialize(dati, Nothing)
    finoAl.fnAssocia(dati, "stampa", 0, -1)
    finoAl.setValoriIniziali()
    finoAl.ndObbligatorio = True
    finoAl.ndAggAutomatico = True
    finoAl.fnAggiornaAspetto(enAggiornaAspetto.tutto)

    daN.fnInitialize(dati, Nothing)
    daN.fnAssocia(dati, "stampa", 0, -1)
    daN.setValoriIniziali()
    daN.ndObbligatorio = True
    daN.ndAggAutomatico = True
    daN.fnAggiornaAspetto(enAggiornaAspetto.tutto)

    aN.fnInitialize(dati, Nothing)
    aN.fnAssocia(dati, "stampa", 0, -1)
    aN.setValoriIniziali()
    aN.ndObbligatorio = True
    aN.ndAggAutomatico = True
    aN.fnAggiornaAspetto(enAggiornaAspetto.tutto)
  End Sub


  ''' <summary>
  ''' Validates in stages and stops with a message at the first failure: errors on anno, then the
  ''' year limit, then the checks for the chosen option. Only after all checks pass does it call
  ''' stampaRegCS, and the form closes only when that call reports rows were printed.
  ''' </summary>
  Private Sub btnStampa_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStampa.Click
    Dim dr As DataRow = dt.Rows(0)
    Dim da As clsStampaDaA
    If anno.getErr.tipo <> enTipoErrore.nessuno Then
      MsgBox("Correggere prima gli errori (campi in rosso).", MsgBoxStyle.Exclamation, "Attenzione")
      Exit Sub
    End If
    ' Only the current and previous years are accepted, the same two years the load handler can
    ' pick as defaults.
    If dr("anno") <> Now.Year AndAlso dr("anno") <> Now.Year - 1 Then
      MsgBox("Anno non valido.", MsgBoxStyle.Exclamation, "Attenzione")
      Exit Sub
    End If
    ' A new clsStampaDaA starts with partenza set to alto.
    da = New clsStampaDaA
    If optOpNuove.Checked Then
      If finoAl.getErr.tipo <> enTipoErrore.nessuno Then
        MsgBox("Correggere prima gli errori (campi in rosso).", MsgBoxStyle.Exclamation, "Attenzione")
        Exit Sub
      End If
      'controllo che 'fino al' abbia l'anno corretto
      If CDate(dr("finoal")).Year <> dr("anno") Then
        MsgBox("Campo 'fino al' non valido (l'anno non è corretto).", MsgBoxStyle.Exclamation, "Attenzione")
        Exit Sub
      End If
      'Prima di continuare devo controllare che non ci sia nessuna operazione che non sia stata numerata nell'anno precedente
      Dim cm As New SqlCommand("Select count(*) from formulari where nRegistrazione is null and dataRegistrazione between @dataDa and @dataA")
      ' Numbering for anno is blocked while the year before it still has unnumbered records, so
      ' years are numbered in order; when anno is last year, this checks two years back.
      cm.Parameters.Add("@dataDa", SqlDbType.DateTime).Value = New Date(dr("anno") - 1, 1, 1)
      cm.Parameters.Add("@dataA", SqlDbType.DateTime).Value = New Date(dr("anno") - 1, 12, 31)
      Dim nOp As Integer = db.fnExeScalar(cm)
      If nOp > 0 Then
        MsgBox("Non è possibile stampare le operazioni dell'anno indicato perché ci sono operazioni di anni precedenti non ancora stampate.", MsgBoxStyle.Exclamation, "Attenzione")
        Exit Sub
      End If
      ' caricoInsufficienteException from the matching step shows the shortfall and aborts before
      ' printing; since Commit is never reached, disposing the connection discards the numbers
      ' already assigned. Other exceptions are not caught here.
      Try
        da = preparaOperazioniNuove(dr("anno"), dr("finoAl"))
      Catch ex As caricoInsufficienteException
        MsgBox(ex.Message, MsgBoxStyle.Critical, "Attenzione")
        Exit Sub
      End Try
    ElseIf optDaA.Checked Then
      If daN.getErr.tipo <> enTipoErrore.nessuno Then
        MsgBox("Correggere prima gli errori (campi in rosso).", MsgBoxStyle.Exclamation, "Attenzione")
        Exit Sub
      End If
      If aN.getErr.tipo <> enTipoErrore.nessuno Then
        MsgBox("Correggere prima gli errori (campi in rosso).", MsgBoxStyle.Exclamation, "Attenzione")
        Exit Sub
      End If
      ' Range mode assigns no numbers and changes no data; it only reprints records whose numbers
      ' already lie between daN and aN in the chosen year.
      da.da = dr("daN")
      da.a = dr("aN")
      da.anno = dr("anno")
    End If
    ' The starting position sets the first Excel row pasted and which Word table rows are blanked;
    ' if no option is checked, the default alto remains.
    If optAlto.Checked Then
      da.partenza = clsStampaDaA.enPartenza.alto
    ElseIf optMedio.Checked Then
      da.partenza = clsStampaDaA.enPartenza.medio
    ElseIf optBasso.Checked Then
      da.partenza = clsStampaDaA.enPartenza.basso
    End If
    If stampaRegCS(da) Then Me.Close()
  End Sub

  Private Sub bttAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAnnulla.Click
    Me.Close()
  End Sub

  ''' <summary>
  ''' Returns the range it just assigned. Example: the year's highest number is 41, so da is 42;
  ''' three unnumbered records dated up to finoA become 42, 43 and 44, so a is 44. If nothing was
  ''' unnumbered, a equals da - 1 and the print query finds no rows.
  ''' </summary>
  Private Function preparaOperazioniNuove(ByVal anno As Integer, ByVal finoA As Date) As clsStampaDaA
    ' Enforces on its own that finoA lies in anno, independently of the caller's check.
    If finoA.Year <> anno Then Throw New Exception("L'anno della data deve essere uguale all'anno specificato")
    Dim risultato As New clsStampaDaA
    With risultato
      .anno = anno
      Dim d As New Date(anno, 1, 1)
      Dim a As New Date(anno, 12, 31)
      Using cn As SqlConnection = db.fnOpenCn
        ' Commands built here carry this transaction, and Commit runs only after every new type-2
        ' record has been matched.
        Dim t As SqlTransaction = cn.BeginTransaction
        Dim cm As New SqlCommand("", cn, t)
        cm.CommandText = "Select max(nRegistrazione)+1 from formulari where dataRegistrazione between @da and @a"
        cm.Parameters.Add("@da", SqlDbType.DateTime).Value = d
        cm.Parameters.Add("@a", SqlDbType.DateTime).Value = a
        ' A year with no numbered records gives NULL from max, which becomes 1, so numbering
        ' restarts at 1 each year.
        .da = nvl(cm.ExecuteScalar, 1)
        Dim sql As String = ""
        'Qui aggiorno i formulari che dovranno avere n. registrazione fino a 'finoA'.
        'In definitiva aggiorno con n. registrazione tutti quelli a data finoA o precedenti, nell'ordine di data, tipo record e id.
        sql = "Update formulari Set nRegistrazione = T.n + @nDisponibile - 1 " &
        "from formulari F inner join (select id,ROW_NUMBER() OVER (Order BY dataRegistrazione,tipoRecord,id) as n from formulari where nRegistrazione is null and dataRegistrazione<=@dataFino and dataRegistrazione between @da and @a) T on F.id=T.id"
        ' ROW_NUMBER gives n = 1, 2, 3 to the unnumbered records of the year dated up to finoA,
        ' and each record gets n + da - 1; with da 42 they become 42, 43, 44. Records dated after
        ' finoA keep NULL until a later run.
        cm = New SqlCommand(sql, cn, t)
        cm.Parameters.Add("@nDisponibile", SqlDbType.Int).Value = .da
        cm.Parameters.Add("@dataFino", SqlDbType.DateTime).Value = finoA
        cm.Parameters.Add("@da", SqlDbType.DateTime).Value = d
        cm.Parameters.Add("@a", SqlDbType.DateTime).Value = a
        cm.ExecuteNonQuery()
        cm = New SqlCommand("", cn, t)
        cm.CommandText = "Select max(nRegistrazione) from formulari where dataRegistrazione between @da and @a"
        cm.Parameters.Add("@da", SqlDbType.DateTime).Value = d
        cm.Parameters.Add("@a", SqlDbType.DateTime).Value = a
        ' Reads back the top number after the update; 0 when the year still has no numbers.
        .a = nvl(cm.ExecuteScalar, 0)
        'Prendo gli schedati di tipo 2 con i numeri di registrazione tra .da e .a. Questi sono completati per cui li devo associare a scarichi non scaricati o parzialmente scaricati.
        cm = New SqlCommand("Select * from formulari where tipoRecord=2 and nRegistrazione between @da and @a and dataRegistrazione between @dataDa and @dataA order by nRegistrazione", cn, t)
        cm.Parameters.Add("@da", SqlDbType.Int).Value = .da
        cm.Parameters.Add("@a", SqlDbType.Int).Value = .a
        cm.Parameters.Add("@dataDa", SqlDbType.DateTime).Value = d
        cm.Parameters.Add("@dataA", SqlDbType.DateTime).Value = a
        ' Only type-2 records numbered in this run are matched. Ordering by number makes earlier
        ' records consume load capacity first.
        Dim dtSchedati2 As DataTable = db.fnExeDT(cm)
        'prendo tutti i carichi con i Kg coperti
        sql = "select F.id,F.nRegistrazione,F.dataRegistrazione,F.cer,F.scaricatoCompletamente," &
                           "F.quantitaKg as totCarico,sum(FCtemp.quantitaKg__S) as totScarico,count(F2.id) as nRighe " &
                           "from formulari F left join formulari_scarichi FCtemp on FCtemp.id_Padre=F.id " &
                           "left join formulari F2 on F2.id=FCtemp.id_formulari__S where F.scaricatoCompletamente=0 and F.nRegistrazione is not null and (F.tipoRecord = 0 Or F.tipoRecord = 1) and (F.dataRegistrazione<@dataA or (F.dataRegistrazione=@dataA and F.nRegistrazione<=@a)) " &
                           "group by F.id,F.nRegistrazione,F.dataRegistrazione,F.cer,F.scaricatoCompletamente,F.quantitaKg order by nRegistrazione"
        'qui seleziono solo i carichi che devono ancora essere scaricati completamente.
        ' Only numbered carichi: an open carico dated after 'fino al' has no number yet and waits for a later print.
        cm = New SqlCommand(sql, cn, t)
        ' Open loads from earlier years are included too: the filter keeps records dated before 31
        ' December of anno, or on that day with a number up to a. Grouping sums the quantities
        ' already linked through formulari_scarichi and counts those links.
        cm.Parameters.Add("@a", SqlDbType.Int).Value = .a
        cm.Parameters.Add("@dataA", SqlDbType.DateTime).Value = a
        Dim dtCarichi As DataTable = db.fnExeDT(cm)
        'Ora per ogni scarico trovo i carichi. 
        For Each drScarico As DataRow In dtSchedati2.Rows
          aggiornaDB(drScarico, dtCarichi, cn, t)
        Next
        ' Reached only when every record was fully covered; an exception from aggiornaDB skips it.
        t.Commit()
      End Using
    End With
    Return risultato
  End Function

  ''' <summary>
  ''' Covers one type-2 record's quantity with open loads of the same cer, lowest number first,
  ''' linking each load used and storing their numbers in stringaCarico. Example: 150 kg against
  ''' loads 12 and 15 with 100 and 80 kg remaining. Load 12 gets 100 and is closed, leaving 50; load
  ''' 15 gets 50 and stays open. stringaCarico becomes "12, 15".
  ''' </summary>
  Private Sub aggiornaDB(ByVal drScarico As DataRow, ByVal dtCarichi As DataTable, cn As SqlClient.SqlConnection, t As SqlClient.SqlTransaction)
    ' The cer value has its apostrophes doubled for the DataTable filter expression, and matches
    ' come sorted by nRegistrazione.
    Dim a() As DataRow = dtCarichi.Select("cer='" & drScarico("cer").ToString.Replace("'", "''") & "'", "nRegistrazione")
    Dim cm As SqlClient.SqlCommand
    Dim stringaCarico As String
    Dim daCoprire As Decimal = 0
    Dim quantitaDaTogliereCarico As Decimal
    ' The verified weight, when present, takes priority over the declared weight.
    If IsDBNull(drScarico("quantitaKgVerificato")) Then
      daCoprire = drScarico("quantitaKg")
    Else
      daCoprire = drScarico("quantitaKgVerificato")
    End If
    stringaCarico = "" 'Qui accumulerò gli n di registrazione dei carichi
    For i As Integer = 0 To a.Length - 1
      ' Loads closed earlier in this run are skipped through the in-memory flag that
      ' inserisciFormulari_Scarichi sets.
      If a(i)("scaricatoCompletamente") = False Then
        ' Remaining capacity is the load quantity minus what is already linked; totScarico is NULL
        ' for a load with no links yet.
        quantitaDaTogliereCarico = a(i)("totCarico") - nvl(a(i)("totScarico"), 0)
        If quantitaDaTogliereCarico > daCoprire Then
          'Lo scarico non è concluso, e non concluderà, alla fine, l'obbligazione relativa al carico. Non imposterò pertanto a true scaricatoCompletamente.
          'Aggiungo id_carico allo scarico e la quantità caricata con lo scarico
          inserisciFormulari_Scarichi(a(i), drScarico("id"), daCoprire, False, cn, t)
          stringaCarico = stringaCarico + ", " + creaStringaCarico(a(i), drScarico)
          ' The whole remainder fits in this load, so it drops to zero.
          daCoprire -= daCoprire
          Exit For
        ElseIf quantitaDaTogliereCarico = daCoprire Then
          'Arrivato qui, il carico ha coperto esattamente i Kg non coperti dello scarico, per cui il carico è saturo e viene impostato scaricatoCompletamente.
          'Aggiungo lo scarico nella rel. formulari_scarichi
          inserisciFormulari_Scarichi(a(i), drScarico("id"), daCoprire, True, cn, t)
          stringaCarico = stringaCarico + ", " + creaStringaCarico(a(i), drScarico)
          daCoprire -= daCoprire
          Exit For
        Else
          'Lo scarico, col carico corrente, concluderà l'operazione di carico
          'aggiungo lo scarico a formulari_scarichi
          inserisciFormulari_Scarichi(a(i), drScarico("id"), quantitaDaTogliereCarico, True, cn, t)
          stringaCarico = stringaCarico + ", " + creaStringaCarico(a(i), drScarico)
          daCoprire -= quantitaDaTogliereCarico
        End If
      End If
    Next
    ' Any remainder after all matching loads means there is not enough load quantity; the
    ' exception aborts the caller's whole numbering transaction.
    If daCoprire > 0 Then
      Dim s As String = "L'operazione di scarico con data registrazione " & drScarico("dataRegistrazione") & " e CER " & drScarico("cer") & " non può essere scaricata. Restano " & daCoprire & " Kg non coperti da operazioni di carico."
      Throw New caricoInsufficienteException(s)
    End If
    ' Drops the leading ", " added before the first number.
    stringaCarico = stringaCarico.Substring(2)
    cm = New SqlClient.SqlCommand("Update formulari set stringaCarico=@stringaCarico where id=@id", cn, t)
    cm.Parameters.Add("@stringaCarico", SqlDbType.VarChar).Value = stringaCarico
    cm.Parameters.AddWithValue("@id", drScarico("id"))
    db.fnExeNonQuery(cm)
  End Sub

  ''' <summary>
  ''' Load numbers restart each year, so a load from another year is written with " del " and its
  ''' year. Example: load 7 from year Y-1 seen from a record of year Y gives "7 del Y-1"; the same
  ''' load seen from a record of Y-1 gives "7".
  ''' </summary>
  Private Function creaStringaCarico(ByVal drCarico As DataRow, ByVal drScarico As DataRow) As String
    If CDate(drCarico("dataRegistrazione")).Year = CDate(drScarico("dataRegistrazione")).Year Then
      Return drCarico("nRegistrazione")
    Else
      Return drCarico("nRegistrazione") & " del " & CDate(drCarico("dataRegistrazione")).Year
    End If
  End Function

  ''' <summary>
  ''' Inserts one link row and mirrors it in the cached load row. nRiga takes the current link
  ''' count, which then grows by one, and totScarico grows by the quantity, so dtCarichi stays in
  ''' step with the database for later records. With concluso set, the load is also flagged fully
  ''' discharged, both in the database and in memory.
  ''' </summary>
  Private Sub inserisciFormulari_Scarichi(ByVal drCarico As DataRow, ByVal idScarico As Long, ByVal quantitaKg As Decimal, ByVal concluso As Boolean, cn As SqlClient.SqlConnection, t As SqlClient.SqlTransaction)
    With New clsSqlRowInsert(Of Long)(db, t, "formulari_scarichi", "id")
      .par("id_Padre") = drCarico("id")
      .par("id_formulari__S") = idScarico
      .par("quantitaKg__S") = quantitaKg
      .par("nRiga") = drCarico("nRighe")
      .fnEsegui(RO.fnNewId)
      drCarico("nRighe") += 1
      drCarico("totScarico") = nvl(drCarico("totScarico"), 0) + quantitaKg
      If concluso Then
        Dim cm As New SqlClient.SqlCommand("Update formulari Set scaricatoCompletamente=1 where id=@id", cn, t)
        cm.Parameters.AddWithValue("@id", drCarico("id"))
        db.fnExeNonQuery(cm)
        drCarico("scaricatoCompletamente") = True
      End If
    End With
  End Sub


  ''' <summary>
  ''' Fetches the numbered records of par.anno between par.da and par.a, with the statoFisico and
  ''' classePericolosita codes translated through _list. It then builds the Excel sheet and the Word
  ''' document. It returns False, without creating either file, when no row matches.
  ''' </summary>
  Private Function stampaRegCS(ByVal par As clsStampaDaA) As Boolean
    Dim cm As New SqlCommand("Select F.*,Lsf.value as statoFisicoDesc,Lcp.value as classePericolositaDesc from formulari F left join _list Lsf on Lsf.nameList='statoFisico' and Lsf.code=F.statoFisico left join _list Lcp on Lcp.nameList='classePericolosita' and Lcp.code=F.classePericolosita where F.nRegistrazione between @daN and @aN and F.dataRegistrazione between @daData and @aData order by nRegistrazione")
    cm.Parameters.Add("@daN", SqlDbType.Int).Value = par.da
    cm.Parameters.Add("@aN", SqlDbType.Int).Value = par.a
    cm.Parameters.Add("@daData", SqlDbType.DateTime).Value = New Date(par.anno, 1, 1)
    cm.Parameters.Add("@aData", SqlDbType.DateTime).Value = New Date(par.anno, 12, 31)
    Dim dt As DataTable = db.fnExeDT(cm)
    ' codAttivitaDest of a carico and the intermediary are never filled
    svuotaTestiNulli(dt.Select())
    If dt.Rows.Count = 0 Then
      MsgBox("Nessuna operazione da stampare con i criteri specificati.", MsgBoxStyle.Information, "Attenzione")
      Return False
    End If
    Dim percFileXls As String
    percFileXls = preparaFoglioExcel(dt, par)
    preparaDocWord(percFileXls, par)
    Return True
  End Function

  ''' <summary>
  ''' Copies each row into a 24-column object array in a fixed column order. It then pastes the
  ''' array into a temporary copy of modelli\registroCS.xls and returns that copy's path.
  ''' </summary>
  Private Function preparaFoglioExcel(ByVal dt As DataTable, ByVal par As clsStampaDaA) As String
    Dim dati(,) As Object
    Dim nColonne As Integer = 24
    ReDim dati(dt.Rows.Count - 1, nColonne - 1)
    For i As Integer = 0 To dt.Rows.Count - 1
      With dt.Rows(i)
        ' Columns 0 and 1 carry an X for a load (tipoRecord 0 or 1) or for a type-2 record; any
        ' other type leaves both cells Nothing.
        If .Item("tipoRecord") = 0 OrElse .Item("tipoRecord") = 1 Then
          dati(i, 0) = "X"
          dati(i, 1) = ""
        ElseIf .Item("tipoRecord") = 2 Then
          dati(i, 0) = ""
          dati(i, 1) = "X"
        End If
        dati(i, 2) = .Item("nRegistrazione")
        dati(i, 3) = .Item("dataRegistrazione")
        dati(i, 4) = .Item("nFormulario")
        dati(i, 5) = .Item("dataFormulario")
        dati(i, 6) = .Item("cer")
        dati(i, 7) = .Item("descrizioneCer")
        dati(i, 8) = .Item("statoFisicoDesc")
        Dim s As String = ""
        Dim temp As Integer
        ' Only the text before the first space of the class description is kept; for example, "AB
        ' cd" becomes "AB".
        If IsDBNull(.Item("classePericolositaDesc")) = False Then
          s = .Item("classePericolositaDesc")
          temp = s.IndexOf(" ")
          If temp > -1 Then s = s.Substring(0, temp)
        End If
        dati(i, 9) = s
        ' A destination code starting with D, in any case, fills columns 10 and 11; one starting
        ' with R fills columns 12 and 13; anything else leaves all four empty.
        If CStr(.Item("codAttivitaDest")).StartsWith("D", StringComparison.OrdinalIgnoreCase) Then
          dati(i, 10) = "X"
          dati(i, 11) = .Item("codAttivitaDest")
          dati(i, 12) = ""
          dati(i, 13) = ""
        ElseIf CStr(.Item("codAttivitaDest")).StartsWith("R", StringComparison.OrdinalIgnoreCase) Then
          dati(i, 10) = ""
          dati(i, 11) = ""
          dati(i, 12) = "X"
          dati(i, 13) = .Item("codAttivitaDest")
        Else
          dati(i, 10) = ""
          dati(i, 11) = ""
          dati(i, 12) = ""
          dati(i, 13) = ""
        End If
        dati(i, 14) = .Item("quantitaKg")
        dati(i, 15) = .Item("quantitaLitri")
        dati(i, 16) = .Item("quantitaMc")
        dati(i, 17) = .Item("quantitaKgVerificato")
        'Intermediario
        dati(i, 18) = .Item("intRagioneSociale")
        ' The intermediary address is composed only when intProvincia is non-empty; otherwise
        ' column 19 stays blank.
        If .Item("intProvincia") <> "" Then
          dati(i, 19) = calcolaIndirizzo(.Item("intIndirizzo"), .Item("intNCivico"), .Item("intCAP"), .Item("intComune"), .Item("intProvincia"))
        Else
          dati(i, 19) = ""
        End If
        dati(i, 20) = .Item("intCodiceFiscale")
        dati(i, 21) = .Item("intAutAlbo")
        'Annotazioni 
        dati(i, 22) = .Item("annotazioni")
        dati(i, 23) = .Item("stringaCarico")
      End With
    Next
    'Crea la versione temporanea del file xls e la apre
    Dim percFileXls As String = modAvvio.app.doc.fnCreateTempDoc(Path.Combine(modAvvio.app.path, "modelli\registroCS.xls"), False)
    With New clsExcelApp(False)
      Dim wb As clsExcelWorkbook = .fnOpenXls(percFileXls, False)
      Dim r As Integer = 0
      ' The starting position picks the first sheet row pasted: alto 2, medio 3, basso 4. Medio
      ' and basso start one and two rows lower, matching the one and two leading rows of the first
      ' Word table that preparaDocWord blanks.
      Select Case par.partenza
        Case clsStampaDaA.enPartenza.alto
          r = 2
        Case clsStampaDaA.enPartenza.medio
          r = 3
        Case clsStampaDaA.enPartenza.basso
          r = 4
      End Select
      wb.fnPasteArray(dati, r, 1, clsExcelWorkbook.enPasteArrayType.keepStyle, False)
      wb.fnSave()
      wb.fnClose()
      .fnQuit()
      Return percFileXls
    End With
  End Function


  ''' <summary>
  ''' Opens a temporary copy of the Word template and runs a catalog merge from the Excel file, read
  ''' through the Jet OLE DB provider from sheet Foglio1, into a new document. It then closes the
  ''' template copy, formats the merged result for the starting position and leaves it visible.
  ''' </summary>
  Public Sub preparaDocWord(ByVal fileXls As String, ByVal par As clsStampaDaA)
    Dim percFileWord As String = modAvvio.app.doc.fnCreateTempDoc(Path.Combine(modAvvio.app.path, "modelli\registroCS.doc"), False)
    Dim doc As clsWordDoc = modAvvio.app.doc.fnOpenWordDoc(frmAvvio, percFileWord).ndWordDoc
    doc.ndBase.MailMerge.MainDocumentType = WdMailMergeMainDocType.wdCatalog
    Dim connectString As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=""" & fileXls & """;Mode=Read"
    doc.ndBase.MailMerge.OpenDataSource(fileXls, , , , , , , , , , , connectString, "SELECT * FROM `Foglio1$`")
    With doc.ndBase.MailMerge
      .Destination = WdMailMergeDestination.wdSendToNewDocument
      .SuppressBlankLines = False
      With .DataSource
        .FirstRecord = 1
        .LastRecord = -16
      End With
      .Execute(False)
    End With
    ' The merge goes to a new document, which remains the active document of the same Word
    ' application after the template copy is closed; it is reached below through ActiveDocument.
    doc.fnClose()
    doc.ndVisibleApp = True
    Dim d As Document = doc.ndWordApp.ndBase.ActiveDocument
    ' Screen updating stays off while rows are formatted and is switched back on at the end.
    d.Application.ScreenUpdating = False
    Dim rng As Range
    Dim selX As Selection
    Dim selY As Selection
    Dim tabella As Table, tabella2 As Table
    With d
      ' Basso whitens the text and removes every border of the first two rows of the first table;
      ' medio does the same for the first row only; alto leaves the table as merged. The blanked
      ' rows still take space, so the visible entries start lower.
      Select Case par.partenza
        Case clsStampaDaA.enPartenza.basso
          tabella = .Tables.Item(1)
          rng = tabella.Rows.Item(1).Range
          rng.Select()
          rng.Font.Color = WdColor.wdColorWhite
          selX = rng.Application.Selection
          With selX
            .Borders.Item(WdBorderType.wdBorderTop).LineStyle = WdLineStyle.wdLineStyleNone
            .Borders.Item(WdBorderType.wdBorderLeft).LineStyle = WdLineStyle.wdLineStyleNone
            .Borders.Item(WdBorderType.wdBorderBottom).LineStyle = WdLineStyle.wdLineStyleNone
            .Borders.Item(WdBorderType.wdBorderRight).LineStyle = WdLineStyle.wdLineStyleNone
            .Borders.Item(WdBorderType.wdBorderVertical).LineStyle = WdLineStyle.wdLineStyleNone
            .Borders.Item(WdBorderType.wdBorderDiagonalDown).LineStyle = WdLineStyle.wdLineStyleNone
            .Borders.Item(WdBorderType.wdBorderDiagonalUp).LineStyle = WdLineStyle.wdLineStyleNone
          End With
          rng = tabella.Rows.Item(2).Range
          rng.Select()
          rng.Font.Color = WdColor.wdColorWhite
          selX = rng.Application.Selection
          With selX
            .Borders.Item(WdBorderType.wdBorderTop).LineStyle = WdLineStyle.wdLineStyleNone
            .Borders.Item(WdBorderType.wdBorderLeft).LineStyle = WdLineStyle.wdLineStyleNone
            .Borders.Item(WdBorderType.wdBorderBottom).LineStyle = WdLineStyle.wdLineStyleNone
            .Borders.Item(WdBorderType.wdBorderRight).LineStyle = WdLineStyle.wdLineStyleNone
            .Borders.Item(WdBorderType.wdBorderVertical).LineStyle = WdLineStyle.wdLineStyleNone
            .Borders.Item(WdBorderType.wdBorderDiagonalDown).LineStyle = WdLineStyle.wdLineStyleNone
            .Borders.Item(WdBorderType.wdBorderDiagonalUp).LineStyle = WdLineStyle.wdLineStyleNone
          End With
        Case clsStampaDaA.enPartenza.medio
          tabella2 = .Tables.Item(1)
          rng = tabella2.Rows.Item(1).Range
          rng.Select()
          rng.Font.Color = WdColor.wdColorWhite
          selY = rng.Application.Selection
          With selY
            .Borders.Item(WdBorderType.wdBorderTop).LineStyle = WdLineStyle.wdLineStyleNone
            .Borders.Item(WdBorderType.wdBorderLeft).LineStyle = WdLineStyle.wdLineStyleNone
            .Borders.Item(WdBorderType.wdBorderBottom).LineStyle = WdLineStyle.wdLineStyleNone
            .Borders.Item(WdBorderType.wdBorderRight).LineStyle = WdLineStyle.wdLineStyleNone
            .Borders.Item(WdBorderType.wdBorderVertical).LineStyle = WdLineStyle.wdLineStyleNone
            .Borders.Item(WdBorderType.wdBorderDiagonalDown).LineStyle = WdLineStyle.wdLineStyleNone
            .Borders.Item(WdBorderType.wdBorderDiagonalUp).LineStyle = WdLineStyle.wdLineStyleNone
          End With
        Case clsStampaDaA.enPartenza.alto

        Case Else
          ' Any other enPartenza value is rejected after the merged document already exists.
          Throw New Exception("Caso non supportato")
      End Select
      .Application.Selection.MoveUp(WdUnits.wdLine, 1)
    End With
    d.Application.ScreenUpdating = True
    ' Marking the merged document as saved stops Word from asking to save it when it is closed.
    CType(doc.ndWordApp.ndBase.ActiveDocument, Document).Saved = True
  End Sub


  ''' <summary>
  ''' Carries a print request between the methods: da and a form an inclusive range of registration
  ''' numbers, anno limits the date window, and partenza is the starting position.
  ''' </summary>
  Public Class clsStampaDaA
    Public da As Integer
    Public a As Integer
    Public anno As Integer
    Public partenza As enPartenza = enPartenza.alto
    Public Enum enPartenza
      alto
      medio
      basso
    End Enum
  End Class

  ''' <summary>
  ''' Raised by aggiornaDB when loads cannot cover a record; btnStampa_Click catches only this type,
  ''' to show its message.
  ''' </summary>
  Public Class caricoInsufficienteException
    Inherits Exception
    Public Sub New(ByVal message As String)
      MyBase.New(message)
    End Sub
  End Class
  
End Class
