Option Explicit On

Imports ns.delegati
Imports ns.nsDB
Imports ns._string
Imports nsLogin
Imports nsControls
Imports ns
Imports ns.A
''' <summary>
''' Remote service object for client calls. Most public methods take a ticket and call
''' inizioOperazioneClient first, then do their database work on one connection and transaction.
''' Methods that write take lockSeriale, so they run one at a time. The private helpers and the _FC
''' hooks (infoTabella, salva, elimina and their variants) add the checks and the table-specific
''' rules. In most methods a failure goes to terminaConErrore, with a label starting "seriale" or
''' "nonSeriale" to match whether the lock is held, and the method then returns Nothing.
''' </summary>
Public Class clsRemObjectB
    Inherits MarshalByRefObject
    Implements nsLogin.iLoginTest
    ''' <summary>
    ''' Raw SQL condition that fnConnetti adds to its login-list query after " and ". Empty means no
    ''' extra filter. For example, "active=1" produces "... where userName&lt;&gt;'prg' and
    ''' active=1".
    ''' </summary>
    Public ndStrWhereLoginUsers As String = ""
    ''' <summary>
    ''' Does the ordinary credential check that fnLoginTest delegates to before it tries its
    ''' flgImpersonate fallback.
    ''' </summary>
    Protected myLoginTest As nsLogin.clsLoginTest
    ''' <summary>
    ''' Only fnConnetti reads through this field; every other method goes through db.
    ''' </summary>
    Protected myDb As clsSqlDb_Server

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function
    ''' <summary>
    ''' Runs before login, so it checks no ticket. It lists the user names a client may choose,
    ''' leaving out 'prg' and anything excluded by ndStrWhereLoginUsers. It returns a fresh ticket
    ''' from _TicketGest along with the instance, database and user from config, and the pwd config
    ''' value passed through ndCrypt.
    ''' </summary>
    Public Function fnConnetti(par As clsConnettiPar) As clsConnettiRis
        Dim lstLoginPossibili As New List(Of String)
        Dim strWhere = ""
        If ndStrWhereLoginUsers <> "" Then
            strWhere = " and " & ndStrWhereLoginUsers
        End If

        Dim dt As DataTable = myDb.fnExeDT("select userName from _users where userName<>'prg'" & strWhere)
        For Each dr As DataRow In dt.Rows
            lstLoginPossibili.Add(dr("userName"))
        Next

        Dim infoDb As New clsInfoDb(config("istanza"), config("database"), config("user"), ndCrypt(config("pwd")))
        Dim ris As New clsConnettiRis(_TicketGest.fnNewTicket, lstLoginPossibili, infoDb)
        Return ris
    End Function
    Public Function getConfig(ticket As clsTicket, par As clsConfigPar) As clsConfigRis
        Dim ris As New clsConfigRis
        Try

            inizioOperazioneClient(ticket)

            ' A missing key gives an empty string rather than an exception, so a caller sees an
            ' absent key and a key set to "" the same way.
            If config.ndLstItem.ContainsKey(par.key) = True Then
                ris.value = config.item(par.key)
            Else
                ris.value = ""
            End If

            Return ris

        Catch ex As Exception
            terminaConErrore(ex, "nonserialeGetConfig")

            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Tries myLoginTest first. On success it resolves a clsUserInfo and registers it in
    ''' app.lstUser under the ticket taken from par.lstPar("ticket"). That entry is how fnSaveRecord
    ''' and fnNewDoc later map a ticket to a user id.
    ''' </summary>
    Public Function fnLoginTest(par As clsLoginTestPar) As clsLoginTestRis Implements iLoginTest.fnLoginTest
        Dim ris = myLoginTest.fnLoginTest(par)

        If ris.autorizzato = True Then
            Dim userInfo = DirectCast(ns._Modulo.ui.Resolve(Of nsControls.clsUserInfo), clsUserInfo)

            userInfo.id = ris.userInfo.id
            userInfo.userName = ris.userInfo.userName
            app.lstUser.Add(par.lstPar("ticket"), userInfo)

        ElseIf db("_users").lstCampi.ContainsKey("flgImpersonate") = True Then
            'controllo se è l'utente prg --> CMQ DEVE ESISTERE
            Dim cmd As New SqlClient.SqlCommand("select count(*) from _users where flgImpersonate=1 and password=@pwd")
            ' This fallback runs only when _users has a flgImpersonate column. If the supplied
            ' password hash matches any user with flgImpersonate=1, the login goes ahead as
            ' par.user, loaded by name, and that user's own password is not checked.
            cmd.Parameters.Add("@pwd", SqlDbType.Binary).Value = par.pwdHash
            If db.fnExeScalar(cmd) > 0 Then
                'Valid user
                cmd = New SqlClient.SqlCommand("select id,userName from _users where userName=@userName")
                cmd.Parameters.Add("@userName", SqlDbType.VarChar).Value = par.user
                Dim dr = db.fnExeDR(cmd)
                ' If par.user does not exist, ris stays as the refused result returned by
                ' myLoginTest.
                If Not IsNothing(dr) Then
                    Dim userInfo = DirectCast(ns._Modulo.ui.Resolve(Of nsControls.clsUserInfo), clsUserInfo)
                    userInfo.id = dr("id")
                    userInfo.userName = dr("userName")
                    app.lstUser.Add(par.lstPar("ticket"), userInfo)
                    ris = New nsLogin.clsLoginTestRis(True, userInfo)
                End If
            End If
        End If


        Return ris
    End Function
    Public Function getRangeId(ticket As clsTicket, par As clsRangeIdPar) As clsRangeIdRis
        Dim ris As New clsRangeIdRis
        ' lockSeriale keeps this call from interleaving with the other locked operations (save,
        ' delete, new document, folder sync). firstId is whatever fnNewId returns for par.range.
        SyncLock lockSeriale
            Try
                inizioOperazioneClient(ticket)

                ris.firstId = db.fnNewId(par.range)

                Return ris

            Catch ex As Exception
                terminaConErrore(ex, "serialeGetRangeId")

                Return Nothing
            End Try
        End SyncLock

    End Function

    ''' <summary>
    ''' Gives fnReadRecordPrivato its own connection and transaction, so the record read and the
    ''' infoTabella hook run on the same transaction. Nothing is written here, and the commit only
    ''' closes the transaction.
    ''' </summary>
    Public Function fnReadRecord(ticket As clsTicket, par As clsReadRecordPar) As clsReadRecordRis
        Try
            inizioOperazioneClient(ticket)

            Using cn As SqlClient.SqlConnection = db.fnOpenCn

                Dim t As SqlClient.SqlTransaction = cn.BeginTransaction

                Dim Ris = fnReadRecordPrivato(ticket, par, t)

                t.Commit()

                Return Ris

            End Using

        Catch ex As Exception
            terminaConErrore(ex, "nonSerialeReadRecord")

            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' The caller owns t. The loaded record is passed to infoTabella as both the current and the
    ''' old data, with operation view. The clsInfoTabellaRis the hook fills goes back to the client
    ''' as datiInfo beside the data.
    ''' </summary>
    Public Function fnReadRecordPrivato(ticket As clsTicket, par As clsReadRecordPar, t As SqlClient.SqlTransaction) As clsReadRecordRis
        Dim dati As clsDati = db.fnReadRecordEx(par.nomeTabella, par.id, t)

        Dim parInfo As New clsFunzioniCustom.clsInfoTabellaPar(t, par.lstPar, ticket, clsFunzioniCustom.enTipoOperazione.view, False, dati, dati, False)
        Dim datiInfo = New clsFunzioniCustom.clsInfoTabellaRis(New Dictionary(Of String, Object))
        _FC.infoTabella(parInfo, datiInfo, parInfo.dati)

        Dim ris As New clsReadRecordRis(dati, datiInfo)

        Return ris
    End Function
    ''' <summary>
    ''' Same shape as fnReadRecord. The private result is rewrapped in a new clsNewRecordRis that
    ''' holds the same dati and datiInfo.
    ''' </summary>
    Public Function fnNewRecord(ticket As clsTicket, par As clsNewRecordPar) As clsNewRecordRis
        Try
            inizioOperazioneClient(ticket)

            Using cn As SqlClient.SqlConnection = db.fnOpenCn

                Dim t As SqlClient.SqlTransaction = cn.BeginTransaction

                Dim Ris = fnNewRecordPrivato(ticket, par, t)

                t.Commit()

                Return New clsNewRecordRis(Ris.dati, Ris.datiInfo)

            End Using

        Catch ex As Exception
            terminaConErrore(ex, "nonSerialeNewRecord")

            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' fnNewRecordEx builds an empty record of par.nomeTabella without using t. infoTabella then
    ''' describes it with operation nuovo. par.setDefault is passed to the hook and also decides
    ''' whether the defaults below are applied.
    ''' </summary>
    Public Function fnNewRecordPrivato(ticket As clsTicket, par As clsNewRecordPar, t As SqlClient.SqlTransaction) As clsNewRecordRis
        Dim dati As clsDati = db.fnNewRecordEx(par.nomeTabella)

        Dim parInfo As New clsFunzioniCustom.clsInfoTabellaPar(t, par.lstPar, ticket, clsFunzioniCustom.enTipoOperazione.nuovo, False, dati, dati, par.setDefault)
        Dim datiInfo = New clsFunzioniCustom.clsInfoTabellaRis(New Dictionary(Of String, Object))
        _FC.infoTabella(parInfo, datiInfo, parInfo.dati)

        ' Only defaults whose key matches a column of the first record are copied. For example,
        ' lstDefault {"stato":1,"note":"x"} on a table with columns id and stato sets only stato,
        ' and the extra key is ignored.
        If par.setDefault = True Then
            Dim dr As DataRow = dati.record(0)
            For Each dc As DataColumn In dr.Table.Columns
                If datiInfo.lstDefault.ContainsKey(dc.ColumnName) = True Then
                    dr(dc.ColumnName) = datiInfo.lstDefault.item(dc.ColumnName)
                End If
            Next
        End If


        Dim ris As New clsNewRecordRis(dati, datiInfo)

        Return ris
    End Function
    ''' <summary>
    ''' Reads the source record inside the transaction, lets fnModifyForCopy prepare it as a copy,
    ''' then asks infoTabella about it with operation duplica. The transaction is committed before
    ''' the result is built, so the later steps touch only the in-memory data.
    ''' </summary>
    Public Function fnCopyRecord(ticket As clsTicket, par As clsCopyRecordPar) As clsCopyRecordRis
        Try
            inizioOperazioneClient(ticket)

            Using cn As SqlClient.SqlConnection = db.fnOpenCn

                Dim t As SqlClient.SqlTransaction = cn.BeginTransaction
                Dim dati As clsDati = db.fnReadRecordEx(par.nomeTabella, par.id, t)

                dati.fnModifyForCopy()

                Dim setDefault As Boolean = False
                Dim parInfo As New clsFunzioniCustom.clsInfoTabellaPar(t, par.lstPar, ticket, clsFunzioniCustom.enTipoOperazione.duplica, False, dati, dati, setDefault)
                Dim datiInfo = New clsFunzioniCustom.clsInfoTabellaRis(New Dictionary(Of String, Object))
                _FC.infoTabella(parInfo, datiInfo, parInfo.dati)

                t.Commit()


                If setDefault = True Then
                    Dim dr As DataRow = dati.record(0)
                    For Each dc As DataColumn In dr.Table.Columns
                        If datiInfo.lstDefault.ContainsKey(dc.ColumnName) = True Then
                            dr(dc.ColumnName) = datiInfo.lstDefault.item(dc.ColumnName)
                        End If
                    Next
                End If

                Dim ris = New clsCopyRecordRis(dati, datiInfo)

                Return ris

            End Using


        Catch ex As Exception
            terminaConErrore(ex, "nonSerialeNewRecord")

            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs under lockSeriale at Serializable isolation. It commits only when
    ''' fnDeleteRecordInternal reports eliminato. Every other outcome rolls back, including a delete
    ''' already issued and then vetoed by eliminaAfter.
    ''' </summary>
    Public Function fnDeleteRecord(ticket As clsTicket, par As clsDeleteRecordPar) As clsFunzioniCustom.clsEliminaRis
        SyncLock lockSeriale
            Try
                inizioOperazioneClient(ticket)

                ' A name whose last underscore is past position 0 counts as a child ("molti")
                ' table and is refused. For example, "ordini_righe" throws, while "_users"
                ' (underscore at position 0) and "clienti" pass.
                If par.nomeTabella.LastIndexOf("_") > 0 Then
                    Throw New Exception("Non è possibile chiamare il metodo 'Elimina' su una tabella molti")
                End If

                Using cn As SqlClient.SqlConnection = db.fnOpenCn

                    Dim t As SqlClient.SqlTransaction = cn.BeginTransaction(IsolationLevel.Serializable)
                    Dim ris = fnDeleteRecordInternal(ticket, t, par)

                    If ris.esitoElimina <> clsFunzioniCustom.enEsitoElimina.eliminato Then
                        t.Rollback()
                    Else
                        t.Commit()
                    End If

                    Return ris

                End Using


            Catch ex As Exception
                terminaConErrore(ex, "serialeDeleteRecord")

                Return Nothing
            End Try
        End SyncLock

    End Function
    ''' <summary>
    ''' A pipeline where each step runs only if the earlier ones left no error. Order: elimina;
    ''' elimina2 if elimina added no errors; the foreign-key check while the outcome is still
    ''' nonDefinito; the actual delete; then eliminaAfter. A record that is not found is reported as
    ''' eliminato, so deleting the same id twice is not an error.
    ''' </summary>
    Public Function fnDeleteRecordInternal(ticket As clsTicket, t As SqlClient.SqlTransaction, par As clsDeleteRecordPar) As clsFunzioniCustom.clsEliminaRis
        Dim ris As New clsFunzioniCustom.clsEliminaRis

        Dim dati As clsDati = db.fnReadRecordEx(par.nomeTabella, par.id, t)

        Dim parC As New clsFunzioniCustom.clsEliminaPar(t, par.lstPar, ticket, False, dati, dati)
        If dati.lstRecord.Count > 0 Then
            'interrogo la classe _FC per verificare se ci sono record collegati
            _FC.elimina(parC, ris, dati)
            If ris.lstErrori.Count > 0 Then
                ris.esitoElimina = clsFunzioniCustom.enEsitoElimina.erroreRecordCollegati
                ris.msg = getMsgDeleteErr(ris.lstErrori)
            Else
                _FC.elimina2(parC, ris, dati)
                If ris.lstErrori.Count > 0 Then
                    ris.esitoElimina = clsFunzioniCustom.enEsitoElimina.erroreRecordCollegati
                    ris.msg = getMsgDeleteErr(ris.lstErrori)
                End If
            End If
            If ris.esitoElimina = clsFunzioniCustom.enEsitoElimina.nonDefinito Then

                ' With False, fnCheckFK looks for tables that refer to the main record. Any hit
                ' blocks the deletion, and getMsgDeleteErr turns the hits into a message listing
                ' each table with its row count.
                Dim lstDTCollegata = db.fnCheckFK(dati, t, False)
                If lstDTCollegata.Count > 0 Then
                    ris.esitoElimina = clsFunzioniCustom.enEsitoElimina.erroreRecordCollegati
                    ris.msg = getMsgDeleteErr(lstDTCollegata)
                Else
                    ' A failing DELETE is recorded as erroreQuery with the full exception text
                    ' instead of propagating. fnDeleteRecord therefore still reaches its rollback
                    ' branch.
                    Try
                        eliminaRecord(t, dati)
                    Catch ex As Exception
                        ris.esitoElimina = clsFunzioniCustom.enEsitoElimina.erroreQuery
                        ris.msg = ex.ToString
                    End Try

                    If ris.esitoElimina <> clsFunzioniCustom.enEsitoElimina.erroreQuery Then
                        ris.esitoElimina = clsFunzioniCustom.enEsitoElimina.eliminato
                    End If

                    ' eliminaAfter runs after the rows are deleted, inside the same transaction.
                    ' Any error it adds turns the outcome into erroreRecordCollegati, which makes
                    ' fnDeleteRecord roll the deletion back.
                    If ris.esitoElimina = clsFunzioniCustom.enEsitoElimina.eliminato Then
                        _FC.eliminaAfter(parC, ris, dati)
                        If ris.lstErrori.Count > 0 Then
                            ris.esitoElimina = clsFunzioniCustom.enEsitoElimina.erroreRecordCollegati
                        End If
                    End If

                End If
            End If


        Else
            ' No row with this id was loaded, so the record is treated as already deleted.
            ris.esitoElimina = clsFunzioniCustom.enEsitoElimina.eliminato
        End If

        Return ris
    End Function
    ''' <summary>
    ''' Deletes the main row by id, then every loaded row of each child table in lstTabelleMolti,
    ''' using an "id in" list that ndToString builds from their id column. Child tables with no
    ''' loaded rows are skipped. Every statement runs on t, so the caller's rollback undoes all of
    ''' them together.
    ''' </summary>
    Private Sub eliminaRecord(t As SqlClient.SqlTransaction, dati As clsDati)
        db.fnExeScalar("delete " & dati.nomeTabella & " where id=" & dati.id, t)

        'elimino anche i figli
        For Each d In dati.lstTabelleMolti.Values
            If d.lstRecord.Count > 0 Then
                db.fnExeScalar("delete " & d.nomeTabella & " where id in " & d.lstRecord.ndToString("id", Nothing), t)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Logs the start and the end of each save; the end entry names the table, the ticket's user id
    ''' and the record id. It runs under lockSeriale at Serializable isolation. It commits on
    ''' salvato or avvisiNeiCampi and rolls back on any other outcome, so warnings alone do not stop
    ''' a save.
    ''' </summary>
    Public Function fnSaveRecord(ticket As clsTicket, par As clsSaveRecordPar) As clsFunzioniCustom.clsSalvaRis
        log.ndWriteOpStart("fnSaveRecord", "")
        SyncLock lockSeriale
            Try
                inizioOperazioneClient(ticket)
                Using cn As SqlClient.SqlConnection = db.fnOpenCn

                    Dim t As SqlClient.SqlTransaction = cn.BeginTransaction(IsolationLevel.Serializable)
                    Dim ris = salvaPrivato(ticket, par, t)

                    If ris.esitoSalvataggio = enEsitoSalvataggio.salvato Or ris.esitoSalvataggio = enEsitoSalvataggio.avvisiNeiCampi Then
                        t.Commit()
                    Else
                        t.Rollback()
                    End If

                    log.ndWriteOpEnd("fnSaveRecord", "Tabella: " & par.dati.nomeTabella & vbCrLf & "Utente: " & app.lstUser(ticket).id & vbCrLf & " id: " & par.dati.id)
                    Return ris

                End Using

            Catch ex As Exception
                ' Errors raised while logging are swallowed here, for example a ticket missing
                ' from app.lstUser or a null par.dati. This way terminaConErrore still receives
                ' the original exception.
                Try
                    log.ndWriteOpEnd("fnSaveRecord", "Errore: Tabella: " & par.dati.nomeTabella & vbCrLf & "Utente: " & app.lstUser(ticket).id & vbCrLf & " id: " & par.dati.id & " err: " & ex.ToString)
                Catch exFalso As Exception
                End Try
                terminaConErrore(ex, "serialeSaveRecord")

                Return Nothing
            End Try
        End SyncLock

    End Function
    ''' <summary>
    ''' Decides between new and modify by counting rows with par.dati.id. It then checks in stages:
    ''' required fields and blocks, child-row deletions, _FC.salva, _FC.salva2, and stops at the
    ''' first stage with a non-warning error. Rows are written with salvaRic, and salvaAfter runs,
    ''' only when the outcome is nonDefinito or avvisiNeiCampi. Example: salva adds one warning
    ''' (flgAvvertimento True), so the outcome is avvisiNeiCampi and the data is written. salvaAfter
    ''' adds nothing, the list still holds that warning, the outcome stays avvisiNeiCampi, and
    ''' fnSaveRecord commits.
    ''' </summary>
    Public Function salvaPrivato(ticket As clsTicket, par As clsSaveRecordPar, t As SqlClient.SqlTransaction) As clsFunzioniCustom.clsSalvaRis
        Dim isNew As Boolean

        Dim ris As New clsFunzioniCustom.clsSalvaRis

        Dim tipoOperazione As clsFunzioniCustom.enTipoOperazione = clsFunzioniCustom.enTipoOperazione.modifica

        ' The table name goes in brackets with every "]" doubled, so "a]b" becomes [a]]b]. nvl
        ' turns a Nothing result into 0. A count of zero means the record is new.
        If _object.nvl(_DbTransaction.ndExeScalar(t, "select count(*) from [" & par.dati.nomeTabella.Replace("]", "]]") & "] where id=" & par.dati.id), 0) = 0 Then
            isNew = True
            tipoOperazione = clsFunzioniCustom.enTipoOperazione.nuovo
        End If

        Dim infoTabella As New clsFunzioniCustom.clsInfoTabellaRis(New Dictionary(Of String, Object))
        Dim parCustom As New clsFunzioniCustom.clsSalvaPar(t, par.lstPar, ticket, isNew, par.dati, Nothing)
        ' datiOld comes from fnDatiOld. It is what infoTabella and the blocks compare the incoming
        ' data against, and it is passed to infoTabella in place of the new data.
        parCustom.datiOld = clsDati_Server.fnDatiOld(par.dati, t, db)
        _FC.infoTabella(New clsFunzioniCustom.clsInfoTabellaPar(t, par.lstPar, ticket, tipoOperazione, True, par.dati, parCustom.datiOld, False), infoTabella, parCustom.datiOld)

        Dim lstErr As New clsLstErrori
        verificaBloccaggiObbligatori(infoTabella, parCustom, lstErr)

        ris.lstCampiErrori = lstErr


        If ris.lstCampiErrori.Count > 0 Then
            ris.esitoSalvataggio = enEsitoSalvataggio.erroriNeiCampi
        Else
            ' Child-row deletions are checked only after every required field and block check has
            ' passed.
            verificaEliminaRecordMolti(parCustom, ris, t)

            If ris.lstCampiErrori.Count > 0 Then
                ris.esitoSalvataggio = enEsitoSalvataggio.erroriNeiCampi
            Else
                _FC.salva(parCustom, ris, par.dati)

                If ris.lstCampiErrori.Count > 0 Then
                    ris.esitoSalvataggio = enEsitoSalvataggio.avvisiNeiCampi
                    For Each ec In ris.lstCampiErrori
                        If ec.flgAvvertimento = False Then
                            ris.esitoSalvataggio = enEsitoSalvataggio.erroriNeiCampi
                            Exit For
                        End If
                    Next
                Else
                    ' After salva2 the outcome becomes avvisiNeiCampi even when the error list is
                    ' empty. That still lets the write below run; only a non-warning entry
                    ' switches it to erroriNeiCampi.
                    _FC.salva2(parCustom, ris, par.dati)
                    ris.esitoSalvataggio = enEsitoSalvataggio.avvisiNeiCampi 'Lo forzo siccome nei veti non esamino il tipo di errore
                    For Each ec In ris.lstCampiErrori
                        If ec.flgAvvertimento = False Then
                            ris.esitoSalvataggio = enEsitoSalvataggio.erroriNeiCampi
                            Exit For
                        End If
                    Next
                End If
            End If
        End If


        If ris.esitoSalvataggio = enEsitoSalvataggio.nonDefinito Or ris.esitoSalvataggio = enEsitoSalvataggio.avvisiNeiCampi Then

            If ris.blnSalvaInDB = True Then 'Non definito mi consente di saltare anche il salvaric nel caso in cui io voglia salvare in un secondo momento, es: le vendite.
                salvaRic(parCustom, parCustom.dati)
            End If
            ' salvaAfter runs whether or not salvaRic wrote anything. An empty error list after it
            ' is the only path that ends in salvato.
            _FC.salvaAfter(parCustom, ris, par.dati)

            If ris.lstCampiErrori.Count > 0 Then
                ris.esitoSalvataggio = enEsitoSalvataggio.avvisiNeiCampi
                For Each ec In ris.lstCampiErrori
                    If ec.flgAvvertimento = False Then
                        ris.esitoSalvataggio = enEsitoSalvataggio.erroriNeiCampi
                        Exit For
                    End If
                Next
            Else
                ris.esitoSalvataggio = enEsitoSalvataggio.salvato
            End If
        End If

        Return ris
    End Function
    ''' <summary>
    ''' The same required-field set is applied to the main table and to each child table;
    ''' verificaObbligatoriRic skips fields a table lacks. blocchi.fnVerifica then compares new
    ''' data, old data and defaults, adding to the same error list.
    ''' </summary>
    Private Sub verificaBloccaggiObbligatori(infoTabella As clsFunzioniCustom.clsInfoTabellaRis, par As clsFunzioniCustom.clsSalvaPar, ris As clsLstErrori)
        verificaObbligatoriRic(par.dati, infoTabella.lstCampiObbligatori, ris)

        For Each d In par.dati.lstTabelleMolti.Values
            verificaObbligatoriRic(d, infoTabella.lstCampiObbligatori, ris)
        Next

        infoTabella.blocchi.fnVerifica(par.dati, par.datiOld, infoTabella.lstDefault, ris)
    End Sub
    ''' <summary>
    ''' A table with no rows produces no errors. Rows whose deleted value is True are skipped; a
    ''' missing deleted column or a null value counts as not deleted. Each empty required field adds
    ''' one non-warning error keyed by the row id, so two rows both missing "nome" give two entries.
    ''' </summary>
    Private Sub verificaObbligatoriRic(dati As clsDati, lstCampiO As HashSet(Of String), ris As clsLstErrori)
        If dati.lstRecord.Count = 0 Then
            Exit Sub
        Else
            For Each campo In lstCampiO
                If dati.lstRecord(0).Table.Columns.Contains(campo) = True Then
                    For Each dr In dati.lstRecord
                        If dr.Table.Columns.Contains("deleted") = False OrElse CBool(nvl(dr("deleted"), False)) = False Then
                            If campoVuoto(dr(campo), dr.Table.Columns(campo).DataType) Then
                                ris.Add(dr("id"), campo, "Campo obbligatorio", False)
                            End If
                        End If
                    Next
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' Writes every row of dati and, when dati is not marked blnFiglio, recurses into its child
    ''' tables. A row whose deleted flag is True is deleted by id and skipped. Any other row is
    ''' updated by id, and if the update touches no row it is inserted. Example: a new child row
    ''' with id 1001 updates 0 rows, so an INSERT is built for it instead.
    ''' </summary>
    Private Sub salvaRic(par As clsFunzioniCustom.clsCustomPar, dati As clsDati)
        For i = 0 To dati.lstRecord.Count - 1
            If dati.lstRecord(0).Table.Columns.Contains("deleted") = True Then
                ' DirectCast needs a non-null Boolean here. A DBNull deleted value throws, and the
                ' save ends in fnSaveRecord's catch.
                If DirectCast(dati.record(i)("deleted"), Boolean) = True Then
                    Dim cmd = New SqlClient.SqlCommand("", par.cn, par.t)
                    cmd.CommandText = "delete " & dati.nomeTabella & " where id=" & dati.id(i)
                    db.fnExeNonQuery(cmd)
                    Continue For
                End If
            End If

            Dim cmdS = New SqlClient.SqlCommand("", par.cn, par.t)
            Dim lstColDaNonSalvare = New List(Of String)(db(dati.nomeTabella).ndLstColDaNonSalvare.ToArray)
            ' lstCampi is the same list object as lstColDaNonSalvare. The "deleted" and "created"
            ' names added on the next line are therefore also in the array passed to fnCmdUpdate
            ' and fnCmdInsert.
            Dim lstCampi = lstColDaNonSalvare
            lstColDaNonSalvare.AddRange({"deleted", "created"})

            clsSqlDb.fnCmdUpdate(cmdS, dati.nomeTabella, "id", dati.record(i), lstCampi.ToArray)
            If db.fnExeNonQuery(cmdS) = 0 Then
                ' Clearing the parameters lets the same command be rebuilt as an INSERT without
                ' the UPDATE's parameters still attached.
                cmdS.Parameters.Clear()
                clsSqlDb.fnCmdInsert(cmdS, dati.nomeTabella, dati.record(i), lstCampi.ToArray)
                db.fnExeNonQuery(cmdS)
            End If
        Next

        If dati.blnFiglio = False Then
            For Each kv In dati.lstTabelleMolti
                salvaRic(par, kv.Value)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Lets the eliminaMolti hook veto deletions in each child table, collecting every veto in one
    ''' clsEliminaRis. Each veto becomes an error on the "deleted" field, keyed by row. Only when
    ''' there are no vetoes does fnCheckFK, called with True, look for tables that still refer to
    ''' child rows being deleted; each referring row is reported under its idDeleted value.
    ''' </summary>
    Private Sub verificaEliminaRecordMolti(par As clsFunzioniCustom.clsSalvaPar, ris As clsFunzioniCustom.clsSalvaRis, t As SqlClient.SqlTransaction)
        Dim ParDel As New clsFunzioniCustom.clsEliminaRis
        Dim parCustom = New clsFunzioniCustom.clsEliminaPar(par.t, par.lstPar, par.ticket, True, par.dati, par.datiOld)
        For Each dati In par.dati.lstTabelleMolti.Values
            _FC.eliminaMolti(parCustom, ParDel, dati)
        Next

        If ParDel.lstErrori.Count > 0 Then
            'segnalo nei campi l'errore.
            For Each kv In ParDel.lstErrori
                ris.lstCampiErrori.Add(kv.Key, "deleted", kv.Value, False)
            Next
        Else
            'segnalo nei campi l'errore verificando le tabelle molti nei confronti dei possibili valori che possono contenere.
            Dim lstDTCollegata = db.fnCheckFK(par.dati, t, True)
            If lstDTCollegata.Count > 0 Then
                For Each lst In lstDTCollegata.Values
                    For Each dt In lst
                        For Each drR As DataRow In dt.Rows
                            Dim msgErr As String = "Riga non eliminabile perché la tabella " & dt.TableName & " fa riferimento ad essa"
                            ris.lstCampiErrori.Add(drR("idDeleted"), "deleted", msgErr, False)
                        Next
                    Next
                Next
            End If

        End If

    End Sub
    ''' <summary>
    ''' Decides emptiness by the Name of the column type. Numbers, Booleans and dates are empty only
    ''' when DBNull, so 0 or False counts as filled. Strings are also empty when "", and byte arrays
    ''' when their length is 0. Any other type, such as a Guid column listed as required, throws and
    ''' aborts the save.
    ''' </summary>
    Protected Function campoVuoto(campo As Object, tipo As Type) As Boolean
        Select Case tipo.Name
            Case GetType(Boolean).Name
                If IsDBNull(campo) Then
                    Return True
                End If

            Case GetType(Byte).Name, GetType(Short).Name, GetType(Integer).Name, GetType(Long).Name, GetType(Single).Name, GetType(Double).Name, GetType(Decimal).Name
                If IsDBNull(campo) Then
                    Return True
                End If

            Case GetType(DateTime).Name
                If IsDBNull(campo) Then
                    Return True
                End If

            Case GetType(String).Name
                If IsDBNull(campo) = True OrElse CStr(campo) = "" Then
                    Return True
                End If

            Case GetType(Byte()).Name
                If IsDBNull(campo) OrElse CType(campo, Byte()).Length = 0 Then
                    Return True
                End If

            Case Else
                Throw New Exception("La funcione campo vuoto non supporta il tipo " & tipo.Name)
        End Select

        Return False
    End Function

    ''' <summary>
    ''' The new id is taken before the lock. Inside one Serializable transaction the method writes
    ''' the metadata row to _doc of the current database and the bytes to dbo._doc of the database
    ''' named getDbName plus "_DOC", both under the same id, so the two rows commit or roll back
    ''' together.
    ''' </summary>
    Public Function fnNewDoc(ticket As clsTicket, par As clsNewDocPar) As clsNewDocRis
        Dim id = db.fnNewId
        Dim ris = New clsNewDocRis(id)

        SyncLock lockSeriale
            Try
                inizioOperazioneClient(ticket)

                Using cn As SqlClient.SqlConnection = db.fnOpenCn

                    Dim t As SqlClient.SqlTransaction = cn.BeginTransaction(IsolationLevel.Serializable)

                    Dim fINfo = New IO.FileInfo(par.name)
                    Dim userInfo = app.lstUser.Item(ticket)

                    Dim SQL As String = "insert into _doc (id, name, extension, id_users__create, id_users__modify, dateCreate, dateModify, size, compress) values (@id, @name, @extension, @id_users__create, @id_users__modify, @dateCreate, @dateModify, @size, @compress)"
                    Dim cmd As New SqlClient.SqlCommand(SQL, cn, t)
                    cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = id
                    ' Name and extension are split from the file name, and any directory part of
                    ' par.name is dropped. For example, "C:\tmp\report.pdf" gives "report" and
                    ' ".pdf", and "readme" gives "readme" and "".
                    cmd.Parameters.Add("@name", SqlDbType.VarChar).Value = fINfo.Name.Substring(0, fINfo.Name.Length - fINfo.Extension.Length)
                    cmd.Parameters.Add("@extension", SqlDbType.VarChar).Value = fINfo.Extension
                    cmd.Parameters.Add("@id_users__create", SqlDbType.BigInt).Value = userInfo.id
                    cmd.Parameters.Add("@id_users__modify", SqlDbType.BigInt).Value = userInfo.id
                    cmd.Parameters.Add("@dateCreate", SqlDbType.DateTime).Value = Now
                    cmd.Parameters.Add("@dateModify", SqlDbType.DateTime).Value = Now
                    ' size is the byte length of par.data exactly as received.
                    cmd.Parameters.Add("@size", SqlDbType.BigInt).Value = par.data.Length
                    cmd.Parameters.Add("@compress", SqlDbType.Bit).Value = False

                    db.fnExeNonQuery(cmd)

                    Dim strDbname = db.getDbName & "_DOC"
                    SQL = "insert into " & strDbname & ".dbo._doc (id, data) values (@id, @data)"

                    cmd = New SqlClient.SqlCommand(SQL, cn, t)
                    cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = id
                    cmd.Parameters.Add("@data", SqlDbType.Binary).Value = par.data

                    db.fnExeNonQuery(cmd)

                    t.Commit()

                    Return ris

                End Using

            Catch ex As Exception
                terminaConErrore(ex, "serialeNewDoc")

                Return Nothing
            End Try
        End SyncLock

    End Function
    ''' <summary>
    ''' Reads the metadata row from _doc first and throws if the id is missing. It then fetches the
    ''' bytes from the companion "_DOC" database; name and extension come from the metadata row.
    ''' </summary>
    Public Function fnReadDoc(ticket As clsTicket, par As clsReadDocPar) As clsReadDocRis
        Try
            inizioOperazioneClient(ticket)

            Dim dr As DataRow = db.fnExeDR("select * from _doc where id=" & par.id)
            If IsNothing(dr) = True Then
                Throw New Exception("Documento con id " & par.id & " non trovato nella tabella _doc")
            End If

            Dim data As Byte()

            Dim strDbname = db.getDbName & "_DOC"
            Dim sql = "select data from " & strDbname & ".dbo._doc where id=" & par.id
            data = db.fnExeScalar(sql)


            Dim ris = New clsReadDocRis(dr("name"), dr("extension"), data)


            Return ris

        Catch ex As Exception
            terminaConErrore(ex, "nonSerialeReadDoc")

            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Sends par.mail through app.smtpServer. The reply carries no data, and this path returns
    ''' Nothing.
    ''' </summary>
    Public Function fnSendMail(ticket As clsTicket, par As clsSendMailPar) As clsSendMailRis
        Try
            inizioOperazioneClient(ticket)

            app.smtpServer.ndSend(par.mail)

            Dim ris = Nothing
            Return ris
        Catch ex As Exception
            terminaConErrore(ex, "nonSerialeSendMail")

            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Under lockSeriale it first refreshes the server's _clientUpdate folder through
    ''' fnSyncModelliServerFolder. It then lists the "modelli" subfolder and lets ndCheckDiff
    ''' compare that list with the client's par.lstDes. The differences go back as lstFileSync.
    ''' </summary>
    Public Function fnSyncModelliFolder(ticket As clsTicket, par As clsSyncModelliFolderPar) As clsSyncModelliFolderRis
        SyncLock lockSeriale
            Dim folder As String
            Dim lstFileFromServer As List(Of _clsAppoggio.clsFileInfo)
            Try
                inizioOperazioneClient(ticket)

                folder = IO.Path.Combine(app.appPath, "_clientUpdate")

                fnSyncModelliServerFolder(folder)

                lstFileFromServer = ndIO.ndReadFolder(IO.Path.Combine(folder, "modelli"), Nothing, Nothing)

                Dim ris = New clsSyncModelliFolderRis
                ris.lstFileSync = ndIO.ndCheckDiff(lstFileFromServer, par.lstDes)
                Return ris

            Catch ex As Exception
                terminaConErrore(ex, "serialeSyncModelliFolder")

                Return Nothing
            End Try
        End SyncLock

    End Function
    ''' <summary>
    ''' Needs no ticket and does not throw to the caller. Any failure, including a name that
    ''' resolves outside the folder, comes back as erroreDiLettura with the exception text in
    ''' ndErrore.
    ''' </summary>
    Public Function fnGetFile(par As clsGetFilePar) As clsGetFileRis
        Dim ris As New clsGetFileRis
        Dim folder = IO.Path.Combine(app.appPath, "_clientUpdate")
        Dim file = IO.Path.Combine(folder, par.nome)
        Try

            ' Both paths are made absolute and the base gets exactly one trailing separator, so
            ' the requested file must resolve inside _clientUpdate, ignoring case. For example,
            ' "..\config.xml" resolves to the parent folder and is refused. A sibling such as
            ' "_clientUpdateOld\x" also fails the prefix test because of the separator.
            Dim baseFull = IO.Path.GetFullPath(folder).TrimEnd(IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
            file = IO.Path.GetFullPath(file)
            If Not file.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase) Then
                Throw New IO.FileNotFoundException("File non trovato", par.nome)
            End If

            Dim infoFile As New System.IO.FileInfo(file)

            ' The server's last-write time travels with the bytes, so fnScriviFile can stamp the
            ' client copy with it.
            ris.ndDataUltimaModifica = infoFile.LastWriteTime

            Dim s As New IO.FileStream(file, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            Dim res(s.Length - 1) As Byte
            s.Read(res, 0, s.Length)
            s.Close()

            ris.ndFile = res
            ris.ndEsito = clsGetFileRis.enEsitoRiceviFile.successo
        Catch ex As Exception
            ris.ndEsito = clsGetFileRis.enEsitoRiceviFile.erroreDiLettura
            ris.ndErrore = ex.ToString
        End Try

        Return ris
    End Function
    ''' <summary>
    ''' Empty request: fnConnetti needs no input.
    ''' </summary>
    <Serializable>
    Public Class clsConnettiPar
    End Class
    ''' <summary>
    ''' Read-only reply from fnConnetti; its values are set once by the constructor.
    ''' </summary>
    <Serializable>
    Public Class clsConnettiRis
        Private myLstLogin As List(Of String)
        Private myTicket As clsTicket
        Private myInfoDb As clsInfoDb
        Public Sub New(ticket As clsTicket, lstLogin As List(Of String), infoDb As clsInfoDb)
            myTicket = ticket
            myLstLogin = lstLogin
            myInfoDb = infoDb
        End Sub
        Public ReadOnly Property lstLogin As List(Of String)
            Get
                Return myLstLogin
            End Get
        End Property
        Public ReadOnly Property ticket As clsTicket
            Get
                Return myTicket
            End Get
        End Property
        Public ReadOnly Property infoDb As clsInfoDb
            Get
                Return myInfoDb
            End Get
        End Property
    End Class

    <Serializable>
    Public Class clsConfigPar
        Public key As String
        Public Sub New(key As String)
            Me.key = key
        End Sub
    End Class
    <Serializable>
    Public Class clsConfigRis
        Public value As String
    End Class

    <Serializable>
    Public Class clsRangeIdPar
        Public range As Integer
    End Class
    <Serializable>
    Public Class clsRangeIdRis
        Public firstId As Long
    End Class

    <Serializable>
    Public Class clsReadRecordPar

        Private _lstPar As Dictionary(Of String, Object)

        Public id As Long
        Public nomeTabella As String

        Public Sub New(id As Long, nomeTabella As String, lstPar As Dictionary(Of String, Object))
            Me.id = id
            Me.nomeTabella = nomeTabella
            Me.lstPar = lstPar
        End Sub

        ''' <summary>
        ''' The getter creates an empty dictionary whenever the field is Nothing, so lstPar never
        ''' returns Nothing, even after Nothing was assigned.
        ''' </summary>
        Public Property lstPar As Dictionary(Of String, Object)
            Get
                If IsNothing(_lstPar) Then
                    _lstPar = New Dictionary(Of String, Object)
                End If

                Return _lstPar
            End Get
            Set(value As Dictionary(Of String, Object))
                _lstPar = value
            End Set
        End Property

    End Class
    <Serializable>
    Public Class clsReadRecordRis
        Public dati As clsDati
        Public datiInfo As clsFunzioniCustom.clsInfoTabellaRis
        Public Sub New(dati As clsDati, datiInfo As clsFunzioniCustom.clsInfoTabellaRis)
            Me.dati = dati
            Me.datiInfo = datiInfo
        End Sub
    End Class
    <Serializable>
    Public Class clsNewRecordPar
        Private _lstPar As Dictionary(Of String, Object)
        Public nomeTabella As String
        Public setDefault As Boolean

        Public Sub New(nomeTabella As String, setDefault As Boolean, lstPar As Dictionary(Of String, Object))
            Me.nomeTabella = nomeTabella
            Me.setDefault = setDefault
            Me.lstPar = lstPar
        End Sub

        Public Property lstPar As Dictionary(Of String, Object)
            Get
                If IsNothing(_lstPar) Then
                    _lstPar = New Dictionary(Of String, Object)
                End If

                Return _lstPar
            End Get
            Set(value As Dictionary(Of String, Object))
                _lstPar = value
            End Set
        End Property

    End Class
    <Serializable>
    Public Class clsNewRecordRis
        Public dati As clsDati
        Public datiInfo As clsFunzioniCustom.clsInfoTabellaRis
        Public Sub New(dati As clsDati, datiInfo As clsFunzioniCustom.clsInfoTabellaRis)
            Me.dati = dati
            Me.datiInfo = datiInfo
        End Sub
    End Class

    <Serializable>
    Public Class clsCopyRecordPar
        Private _lstPar As Dictionary(Of String, Object)
        Public id As Long
        Public nomeTabella As String

        Public Sub New(id As Long, nomeTabella As String, lstPar As Dictionary(Of String, Object))
            Me.id = id
            Me.nomeTabella = nomeTabella
            Me.lstPar = lstPar
        End Sub

        Public Property lstPar As Dictionary(Of String, Object)
            Get
                If IsNothing(_lstPar) Then
                    _lstPar = New Dictionary(Of String, Object)
                End If

                Return _lstPar
            End Get
            Set(value As Dictionary(Of String, Object))
                _lstPar = value
            End Set
        End Property

    End Class
    <Serializable>
    Public Class clsCopyRecordRis
        Public dati As clsDati
        Public datiInfo As clsFunzioniCustom.clsInfoTabellaRis
        Public Sub New(dati As clsDati, datiInfo As clsFunzioniCustom.clsInfoTabellaRis)
            Me.dati = dati
            Me.datiInfo = datiInfo
        End Sub
    End Class

    ''' <summary>
    ''' No constructor, so the caller sets id and nomeTabella directly; lstPar starts empty through
    ''' its getter.
    ''' </summary>
    <Serializable>
    Public Class clsDeleteRecordPar
        Private _lstPar As Dictionary(Of String, Object)
        Public id As Long
        Public nomeTabella As String

        Public Property lstPar As Dictionary(Of String, Object)
            Get
                If IsNothing(_lstPar) Then
                    _lstPar = New Dictionary(Of String, Object)
                End If

                Return _lstPar
            End Get
            Set(value As Dictionary(Of String, Object))
                _lstPar = value
            End Set
        End Property

    End Class
    <Serializable>
    Public Class clsSaveRecordPar
        Private _lstPar As Dictionary(Of String, Object)
        Public dati As clsDati

        Public Sub New(dati As clsDati, lstpar As Dictionary(Of String, Object))
            Me.dati = dati
            Me.lstPar = lstpar
        End Sub
        Public Property lstPar As Dictionary(Of String, Object)
            Get
                If IsNothing(_lstPar) Then
                    _lstPar = New Dictionary(Of String, Object)
                End If

                Return _lstPar
            End Get
            Set(value As Dictionary(Of String, Object))
                _lstPar = value
            End Set
        End Property
    End Class

    <Serializable>
    Public Class clsNewDocPar
        Public name As String
        Public compress As Boolean
        Public data As Byte()
        Public Sub New(name As String, compress As Boolean, data As Byte())
            Me.name = name
            Me.compress = compress
            Me.data = data
        End Sub
    End Class

    <Serializable>
    Public Class clsNewDocRis
        Public id As Long
        Public Sub New(id As Long)
            Me.id = id
        End Sub
    End Class
    <Serializable>
    Public Class clsReadDocPar
        Public id As Long
        Public Sub New(id As Long)
            Me.id = id
        End Sub
    End Class
    <Serializable>
    Public Class clsReadDocRis
        Public name As String
        Public extension As String
        Public data As Byte()
        Public Sub New(name As String, extension As String, data As Byte())
            Me.name = name
            Me.extension = extension
            Me.data = data
        End Sub
    End Class

    <Serializable>
    Public Class clsSendMailPar
        Public mail As ndMail.clsMail
        Public Sub New(mail As ndMail.clsMail)
            Me.mail = mail
        End Sub
    End Class
    <Serializable>
    Public Class clsSendMailRis

    End Class
    <Serializable>
    Public Class clsSyncModelliFolderPar
        Public ticket As clsTicket
        Public lstDes As List(Of _clsAppoggio.clsFileInfo)
        Public Sub New(lstDes As List(Of _clsAppoggio.clsFileInfo), ticket As clsTicket)
            Me.lstDes = lstDes
            Me.ticket = ticket
        End Sub
    End Class
    <Serializable>
    Public Class clsSyncModelliFolderRis
        Public lstFileSync As List(Of _clsAppoggio.clsCheckDiffRis)
    End Class
    <Serializable>
    Public Class clsGetFilePar
        Public nome As String
        Public Sub New(nomeFile As String)
            Me.nome = nomeFile
        End Sub
    End Class
    <Serializable>
    Public Class clsGetFileRis
        Public ndEsito As enEsitoRiceviFile
        Public ndErrore As String
        Public ndDataUltimaModifica As DateTime
        Public ndFile() As Byte

        Public Enum enEsitoRiceviFile
            successo
            erroreDiLettura
        End Enum

        ''' <summary>
        ''' Creates the destination directory, overwrites any existing file, then sets its
        ''' last-write time to the server's ndDataUltimaModifica.
        ''' </summary>
        Public Sub fnScriviFile(nomeFile As String)
            Dim dest As New System.IO.FileInfo(nomeFile)
            System.IO.Directory.CreateDirectory(dest.DirectoryName)
            Dim s As IO.FileStream = dest.Open(IO.FileMode.Create, IO.FileAccess.Write)

            s.Write(ndFile, 0, ndFile.Length)
            s.Close()
            dest.LastWriteTime = ndDataUltimaModifica
        End Sub
    End Class
    ''' <summary>
    ''' nonDefinito is 0, so any field of this type that has not been assigned holds nonDefinito.
    ''' </summary>
    Public Enum enEsitoSalvataggio
        nonDefinito
        salvato
        avvisiNeiCampi
        erroriNeiCampi
        erroreRecordEliminato
        erroreRecordModificato
        erroriQuery
        ''' <summary>
        ''' The client's names: the same outcomes, and the client's own check stopping a save.
        ''' </summary>
        ok = salvato
        okWarnings = avvisiNeiCampi
        errDatiErrati = erroriNeiCampi
        recordDeleted = erroreRecordEliminato
        recordModificatoPrimaDiUserCorrente = erroreRecordModificato
        errGeneric = erroriQuery
        ''' <summary>
        ''' Same value (0) as nonDefinito, so an outcome that was never set compares equal to this
        ''' name.
        ''' </summary>
        errGenericoField = nonDefinito
        ''' <summary>
        ''' 7 is one past erroriQuery (6), so this name matches none of the values above.
        ''' </summary>
        erroreValidazione2 = 7
    End Enum

    ''' <summary>
    ''' Builds one line per referring table. For example, a table righe with 3 referring rows adds
    ''' "tabella righe: 3 record".
    ''' </summary>
    Private Function getMsgDeleteErr(lstDt As Dictionary(Of String, List(Of DataTable))) As String
        Dim Ris As String = "le seguenti tabelle hanno dei record che fanno riferimento al record che si vuole eliminare:" & vbCrLf & vbCrLf
        For Each valDt In lstDt.Values
            For Each dt In valDt
                Ris = Ris & "tabella " & dt.TableName & ": " & dt.Rows.Count & " record" & vbCrLf
            Next
        Next
        Return Ris
    End Function
    ''' <summary>
    ''' Puts a line break before each message, so a non-empty result starts with vbCrLf. An empty
    ''' dictionary gives "".
    ''' </summary>
    Private Function getMsgDeleteErr(errori As Dictionary(Of Long, String)) As String
        Dim Ris As String = ""
        For Each errore In errori.Values
            Ris = Ris & vbCrLf & errore
        Next

        Return Ris
    End Function
End Class
