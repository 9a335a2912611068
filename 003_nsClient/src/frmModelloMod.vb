' Binds one data record and its table info to the bound controls found on the form, and saves,
' reloads or replaces that record through RO. On Load, fnLoad walks the control tree to fill the
' lists in s, loads settings, then runs fnInitialize, fnAssocia and fnAssociaEnd in that order;
' fnRiassocia and the New button repeat the last two after fetching fresh data. A save runs
' fnChangeCommit, fnSalvaCheckInternalControlError, fnSaveRecord, fnSalvaErrorMessage, fnDataSync
' on success, then fnSalvaReturn. The flags in s.opInCorso mark binding and closing in progress,
' and once closing is True, FormClosing skips the unsaved-changes prompt.
Imports nsControls
Imports ns

Partial Public Class frmModelloMod
    Inherits nsControls.frmBase

    ''' <summary>
    ''' All per-form state lives here: the record, its table info, the control lists built by
    ''' creaControlliCollection, the parameters and the operation flags.
    ''' </summary>
    Public s As New clsStato

    ''' <summary>
    ''' Key code saved by KeyDown so the following KeyPress can tell the numeric keypad decimal key
    ''' from the ordinary period key.
    ''' </summary>
    Private tastoPremuto As Keys

    ''' <summary>
    ''' Evento cambio stato di sola lettura
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Event evReadOnlyChanged(sender As Object, e As EventArgs)

    ''' <summary>
    ''' Evento alzato al cambiamento di stato di sola lettura
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub onEvReadOnlyChanged()
        RaiseEvent evReadOnlyChanged(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' Modalità di sola lettura
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ndReadOnly() As Boolean
        Get
            ' The value is kept in s, so it can be set before Load, while the control lists are
            ' still empty; fnLoad reapplies it once the lists are filled.
            Return s.ndReadOnly
        End Get
        Set(value As Boolean)
            ' The flag is stored before the controls are updated, so evReadOnlyChanged handlers
            ' already read the new value.
            s.ndReadOnly = value

            ' In read-only mode Save and New are disabled and the Cancel button becomes a Close
            ' button.
            Me.bttSalva.Enabled = Not value
            Me.bttNuovo.Enabled = Not value

            Dim ctlAss As iCtlAssociatoSingoloCampo
            Dim ctlNM As iCtlAssociatoMolti
            If value Then
                Me.bttAnnulla.Text = "Chiudi"

                ' Each single-field control gets a readOnly lock with its message; the False
                ' branch removes only that lock type, so external locks added by bloccaUno stay in
                ' place.
                For Each ctlAss In s.lstICtlAssociatoSingoloCampo.Values
                    ctlAss.fnAggiungiBlocco(enTipoBlocco.readOnly, "Il record è stato aperto in sola lettura")
                Next

                ' Multi-record controls take a plain read-only property instead of typed locks.
                For Each ctlNM In s.lstICtlAssociatoMolti
                    ctlNM.ndReadOnly = True
                Next

            Else
                Me.bttAnnulla.Text = "Annulla"

                For Each ctlAss In s.lstICtlAssociatoSingoloCampo.Values
                    ctlAss.fnRimuoviBlocco(enTipoBlocco.readOnly)
                Next

                For Each ctlNM In s.lstICtlAssociatoMolti
                    ctlNM.ndReadOnly = False
                Next

            End If

            ' Raised on every assignment, including reassigning True when the value is unchanged,
            ' as fnLoad and fnRiassocia do.
            onEvReadOnlyChanged()

        End Set
    End Property

    ''' <summary>
    ''' Routine che effettua tutte le operazioni sul form e sui suoi controlli per caricare e visualizzare i dati
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub fnLoad()

        ' Must come first: every later step iterates the lists this fills, and before it runs they
        ' are empty.
        Me.creaControlliCollection(Me.Controls)


        Dim Byt() As Byte = Nothing

        'Carica gli elementi dei controlli
        For Each settings As iSettings In Me.s.lstISettings
            ' Each settings control is loaded under the key the application settings compute for
            ' that control.
            modAvvio.app.settings.load(modAvvio.app.settings.getKey(settings), settings, False)
        Next

        ' The order matters: controls receive data and info, are then bound one by one, and only
        ' after all are bound get their end notification.
        fnInitialize()
        fnAssocia()

        fnAssociaEnd()

        ' Reassigning True is needed because the setter did nothing while the lists were empty,
        ' and fnAssocia clears every lock through bloccaUno, including a readOnly lock.
        If Me.ndReadOnly Then

            Me.ndReadOnly = True

        End If

    End Sub

    ''' <summary>
    ''' lstICtlAssociato holds both single-field and multi-record controls, so all of them receive
    ''' the record and its table info.
    ''' </summary>
    Protected Overridable Sub fnInitialize()

        For Each ctl As iCtlAssociato In s.lstICtlAssociato
            ctl.fnInitialize(s.dati, s.datiInfo)
        Next

    End Sub

    Protected Overridable Sub fnAssocia()

        ' Record id and table name are read once and handed to the lock and required-field checks
        ' for every control.
        Dim id As Long = s.dati.id
        Dim tabUno As String = s.dati.nomeTabella

        For Each ctlAss As iCtlAssociatoSingoloCampo In s.lstICtlAssociatoSingoloCampo.Values
            ' Automatic update stays off while each control is bound, given initial values, locked
            ' and redrawn, and is turned back on only at the end of its loop pass.
            ctlAss.ndAggAutomatico = False
            ctlAss.fnAssocia(s.dati, s.dati.nomeTabella, 0, -1L)

            ctlAss.setValoriIniziali()

            ' bloccaUno first removes every lock type, so any readOnly lock is lost here and must
            ' be reapplied by the caller.
            Me.bloccaUno(ctlAss, tabUno, id)
            Me.obbligatoriUno(ctlAss, tabUno, id)
            ctlAss.fnAggiornaAspetto(enAggiornaAspetto.none)

            ctlAss.ndAggAutomatico = True
        Next

        ' All multi-record controls are bound in this pass before any of them sets initial values
        ' in the next one.
        For Each ctlNM As iCtlAssociatoMolti In s.lstICtlAssociatoMolti
            ctlNM.ndAggAutomatico = False
            ctlNM.fnAssocia(s.dati, s.datiInfo)
        Next

        For Each ctlNM As iCtlAssociatoMolti In s.lstICtlAssociatoMolti
            ctlNM.setValoriIniziali()
            ctlNM.fnAggiornaAspetto(enAggiornaAspetto.none)

            ctlNM.ndAggAutomatico = True
        Next

        ' Repaints the form and all child controls after rebinding.
        Me.Invalidate(True)

    End Sub

    ''' <summary>
    ''' Runs only after fnAssocia has bound every control, so each end hook can count on the others
    ''' being bound.
    ''' </summary>
    Protected Overridable Sub fnAssociaEnd()

        For Each ctl As iCtlAssociato In s.lstICtlAssociato
            ctl.onAssociaAllControlEnd()
        Next

    End Sub

    ''' <summary>
    ''' Routine per ricaricare i dati da DB senza ricaricare il layout
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Sub fnRiassocia()

        ' Re-reads the same table and id with the current parameters; only dati and datiInfo are
        ' replaced, while the layout and control lists stay as built by fnLoad.
        Dim RORis As nsServer.clsRemObjectB.clsReadRecordRis = RO.fnReadRecord(s.dati.nomeTabella, s.dati.id, s.lstPar)
        s.dati = RORis.dati
        s.datiInfo = RORis.datiInfo

        ' Marks binding in progress for the rebinding below, then restores read-only locks that
        ' fnAssocia cleared.
        s.opInCorso.loading = True

        fnAssocia()
        fnAssociaEnd()

        If Me.ndReadOnly Then
            Me.ndReadOnly = True
        End If

        s.opInCorso.loading = False

    End Sub

    Protected Overridable Sub ndBeforeFormClosing(ByRef cancel As Boolean)
        'metodo vuoto; da estendere per ulteriori eventuali controlli prima della chiusura del form

    End Sub

    ''' <summary>
    ''' blnSalvato is True only for the ok and okWarnings outcomes mapped in fnSalvaReturn; lstPar
    ''' is created empty on first read, so readers never get Nothing even when the constructor
    ''' received Nothing.
    ''' </summary>
    Public Class clsSalvaRis
        Public blnSalvato As Boolean
        Public lstCampiErrori As nsDB.clsLstErrori
        Private _lstPar As Dictionary(Of String, Object)
        Public Sub New(blnSalvato As Boolean, lstCampiErrori As nsDB.clsLstErrori, lstPar As Dictionary(Of String, Object))
            Me.blnSalvato = blnSalvato
            Me.lstCampiErrori = lstCampiErrori
            Me.lstPar = lstPar
        End Sub

        Public Property lstPar As Dictionary(Of String, Object)
            Get
                If IsNothing(_lstPar) Then _lstPar = New Dictionary(Of String, Object)
                Return _lstPar
            End Get
            Set(value As Dictionary(Of String, Object))
                _lstPar = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Returns Nothing when no control has a blocking error, and fnSalva treats Nothing as
    ''' permission to go on. The scan stops at the first blocking error, so controls before it have
    ''' had their errors cleared while later ones keep theirs.
    ''' </summary>
    Protected Function fnSalvaCheckInternalControlError() As clsSalvaRis

        Dim ctlAss As iCtlAssociatoSingoloCampo
        Dim ctlNM As iCtlAssociatoMolti


        'Controlla gli errori dei controlli interni
        For Each ctlAss In s.lstICtlAssociatoSingoloCampo.Values
            If ctlAss.getErr.tipo = enTipoErrore.bloccante Then
                Microsoft.VisualBasic.MsgBox("Impossibile salvare. E' necessario correggere prima gli errori (campi evidenziati in rosso)", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, "Attenzione")
                Return New clsSalvaRis(False, Nothing, Nothing)
            Else
                ctlAss.fnClearErr()
            End If
        Next

        For Each ctlNM In s.lstICtlAssociatoMolti
            If ctlNM.getErr.tipo = enTipoErrore.bloccante Then
                Microsoft.VisualBasic.MsgBox("Impossibile salvare. E' necessario correggere prima gli errori (campi evidenziati in rosso)", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, "Attenzione")
                Return New clsSalvaRis(False, Nothing, Nothing)
            Else
                ctlNM.fnClearErr()
            End If

        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' visualizza il messaggio a seconda del risultato di un salvataggio a DB
    ''' </summary>
    ''' <param name="RORis"></param>
    ''' <remarks></remarks>
    Protected Sub fnSalvaErrorMessage(RORis As nsServer.clsFunzioniCustom.clsSalvaRis)
        ' Only server errors whose id matches this record are applied to single-field controls.
        Dim idUno As Long = s.dati.id
        Dim msg As String

        ' okWarnings lists every description, one per line; ok and any outcome not listed here
        ' show nothing.
        Select Case RORis.esitoSalvataggio
            Case nsServer.clsRemObjectB.enEsitoSalvataggio.okWarnings
                msg = ""
                For Each [error] As nsDB.clsCampoErrore In RORis.lstCampiErrori
                    msg &= [error].descr & vbNewLine
                Next
                app.msgBox(msg, enMsgType.attenzione, enMsgButton.ok)

            Case nsServer.clsRemObjectB.enEsitoSalvataggio.recordDeleted
                Microsoft.VisualBasic.MsgBox("Il record è stato eliminato da un altro utente; non è possibile effettuare il salvataggio.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, "Attenzione")

            Case nsServer.clsRemObjectB.enEsitoSalvataggio.recordModificatoPrimaDiUserCorrente
                Microsoft.VisualBasic.MsgBox("Il record è stato modificato da un altro utente; non è possibile effettuare il salvataggio.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, "Attenzione")

            Case nsServer.clsRemObjectB.enEsitoSalvataggio.errDatiErrati
                For Each [error] As nsDB.clsCampoErrore In RORis.lstCampiErrori
                    ' Errors are matched by column name through the case-insensitive dictionary;
                    ' errors for columns with no control are skipped here but still appear in the
                    ' summary message below.
                    If [error].id = idUno Then
                        If s.lstICtlAssociatoSingoloCampo.ContainsKey([error].colName) Then s.lstICtlAssociatoSingoloCampo.Item([error].colName).setErr(New clsErrore(enTipoErrore.esterno, [error].descr))
                    End If
                Next

                ' Every multi-record control receives the full error list and is then redrawn to
                ' show errors.
                For Each ctlNM As iCtlAssociatoMolti In s.lstICtlAssociatoMolti
                    ctlNM.setErrEsterni(RORis.lstCampiErrori, False)
                Next
                For Each ctlNM As iCtlAssociatoMolti In s.lstICtlAssociatoMolti
                    ctlNM.fnAggiornaAspetto(enAggiornaAspetto.error)
                Next
                app.msgBox("Impossibile salvare. E' necessario correggere gli errori (campi evidenziati in rosso)", RORis.lstCampiErrori.ndToString("", "", vbNewLine), enMsgType.informazione, enMsgButton.ok)

            Case nsServer.clsRemObjectB.enEsitoSalvataggio.errGenericoField
                Microsoft.VisualBasic.MsgBox("Errore non identificato in uno dei campi presenti. Modificare i valori e riprovare.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, "Attenzione")

            Case nsServer.clsRemObjectB.enEsitoSalvataggio.errGeneric
                Microsoft.VisualBasic.MsgBox("Errore non identificato.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, "Attenzione")

            Case nsServer.clsRemObjectB.enEsitoSalvataggio.ok

        End Select


    End Sub

    ''' <summary>
    ''' Only ok and okWarnings count as saved; every other outcome, including ones not named here,
    ''' counts as not saved.
    ''' </summary>
    Protected Function fnSalvaReturn(RORis As nsServer.clsFunzioniCustom.clsSalvaRis) As clsSalvaRis

        Select Case RORis.esitoSalvataggio
            Case nsServer.clsRemObjectB.enEsitoSalvataggio.ok,
                    nsServer.clsRemObjectB.enEsitoSalvataggio.okWarnings
                Return New clsSalvaRis(True, RORis.lstCampiErrori, RORis.lstPar)
            Case Else
                Return New clsSalvaRis(False, RORis.lstCampiErrori, RORis.lstPar)
        End Select

    End Function

    ''' <summary>
    ''' Ends pending grid edits so values typed into a cell reach the data before a save or a
    ''' modification check. Each multi-record control is cast to Control by the loop.
    ''' </summary>
    Protected Sub fnChangeCommit()

        For Each ctrlNM As Control In s.lstICtlAssociatoMolti
            If TypeOf (ctrlNM) Is ndGrigliaMolti Then
                Dim grid As ndGrigliaMolti = DirectCast(ctrlNM, ndGrigliaMolti)
                grid.EndEdit()
            End If
        Next

    End Sub

    ''' <summary>
    ''' Esegue il salvataggio e riporta l'esito dell'operazione.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function fnSalva() As clsSalvaRis
        Dim ris As clsSalvaRis
        Dim RORis As nsServer.clsFunzioniCustom.clsSalvaRis

        ' Checked first, so a read-only form never commits edits or contacts the server.
        If Me.ndReadOnly Then
            Microsoft.VisualBasic.MsgBox("Il salvataggio non è consentito perché il record è aperto in sola lettura", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, "Attenzione")
            Return New clsSalvaRis(False, Nothing, Nothing)
        End If

        Me.fnChangeCommit()

        ' A non-Nothing result means a blocking control error was already shown to the user.
        ris = fnSalvaCheckInternalControlError()
        If Not IsNothing(ris) Then Return ris

        ' s.dati is passed as both input and ByRef result, so the record returned by the save can
        ' replace s.dati before fnDataSync reads its id and created flag.
        RORis = fnSaveRecord(s.dati, s.dati, s.lstPar)

        fnSalvaErrorMessage(RORis)

        If RORis.esitoSalvataggio = nsServer.clsRemObjectB.enEsitoSalvataggio.okWarnings Or
                RORis.esitoSalvataggio = nsServer.clsRemObjectB.enEsitoSalvataggio.ok Then

            'Effettua la sync dei dati una volta salvati correttamente
            Me.fnDataSync()
        End If

        Return fnSalvaReturn(RORis)

    End Function

    ''' <summary>
    ''' Overridable hook: derived forms can change how the record is saved while keeping the checks
    ''' and messages in fnSalva.
    ''' </summary>
    Public Overridable Function fnSaveRecord(dati As nsDB.clsDati, ByRef datiRis As nsDB.clsDati, lstPar As Dictionary(Of String, Object)) As nsServer.clsFunzioniCustom.clsSalvaRis

        Return RO.fnSaveRecord(dati, datiRis, lstPar)

    End Function

    ''' <summary>
    ''' Nothing entries are skipped. The "created" column of the first row selects the created or
    ''' modified notification, which carries the record id.
    ''' </summary>
    Public Overridable Sub fnDataSync()

        For Each ctrl As iDataSync In s.lstDataSync

            If IsNothing(ctrl) Then Continue For

            If s.dati.record(0)("created") Then
                ctrl.fnDataSync(nsControls.enDataSyncType.created, s.dati.id)
            Else
                ctrl.fnDataSync(nsControls.enDataSyncType.modified, s.dati.id)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Routine per chiudere il form
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub fnChiudiForm()
        ' Setting closing before Close lets FormClosing skip its save prompt, because the caller
        ' has already handled saving.
        s.opInCorso.closing = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Ritorna se i dati sono modificati
    ''' </summary>
    ''' <returns>Ritorna True / False</returns>
    ''' <remarks></remarks>
    Public Function isModified() As Boolean
        ' Grid edits are committed first so uncommitted cell changes count; the loop stops at the
        ' first modified control.
        isModified = False

        Me.fnChangeCommit()

        For Each ctlAss As iCtlAssociato In s.lstICtlAssociato

            If ctlAss.isModified Then
                isModified = True
                Exit For
            End If

        Next

    End Function

    Private Sub frmModelloMod_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        Me.tastoPremuto = e.KeyCode

    End Sub

    ''' <summary>
    ''' With the numeric keypad decimal key, the typed character becomes a comma whatever character
    ''' that key produced.
    ''' </summary>
    Private Sub frmModelloMod_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress

        If Me.tastoPremuto = Keys.Decimal Then
            e.KeyChar = ","c
        End If
    End Sub

    Private Sub frmModelloMod_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Skips loading in the designer, where there is no application state or data.
        If Me.DesignMode Then Exit Sub

        ' Settings-save and code-generation buttons are shown only to users flagged as
        ' programmers.
        If app.user.isPrg Then
            Me.bttSalvaImpostazioni.Visible = True
            Me.bttGeneraCodice.Visible = True
        End If

        ' loading stays True for the whole initial load and is cleared afterward.
        s.opInCorso.loading = True
        fnLoad()
        s.opInCorso.loading = False


    End Sub

    Private Sub bttSalva_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttSalva.Click

        Dim ris As clsSalvaRis = Me.fnSalva
        ' The form closes only after a successful save; on failure it stays open with the errors
        ' shown.
        If ris.blnSalvato Then
            Me.fnChiudiForm()
        End If

    End Sub

    Private Sub bttAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttAnnulla.Click

        ' A read-only form closes without asking, since it can hold no changes to save.
        Dim blnOK As Boolean = True
        If Not Me.ndReadOnly Then
            blnOK = chiediConferma("Salvare le modifiche prima di uscire?")
        End If

        If blnOK Then
            Me.fnChiudiForm()
        End If

    End Sub

    Private Sub bttNuovo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttNuovo.Click

        ' Proceeds when nothing changed, when the user answers No, or when Yes leads to a
        ' successful save; the new record comes from RO for the same table and parameters.
        If chiediConferma("Salvare le modifiche prima di creare un nuovo record?") Then

            Dim RORis As nsServer.clsRemObjectB.clsNewRecordRis = RO.fnNewRecord(s.dati.nomeTabella, True, s.lstPar)
            s.dati = RORis.dati
            s.datiInfo = RORis.datiInfo

            s.opInCorso.loading = True

            fnAssocia()
            fnAssociaEnd()

            s.opInCorso.loading = False

        End If

    End Sub

    Private Sub frmModelloMod_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' The hook receives e.Cancel by reference, but when no close is already in progress the
        ' answer below overwrites whatever the hook set.
        ndBeforeFormClosing(e.Cancel)

        ' closing True means fnChiudiForm or an earlier pass here has already handled saving, so
        ' the prompt is skipped.
        If Not s.opInCorso.closing Then
            Dim blnOK As Boolean = True
            If Not Me.ndReadOnly Then
                blnOK = chiediConferma("Salvare le modifiche prima di uscire?")
            End If

            If blnOK Then
                e.Cancel = False
                ' Marks closing so a second FormClosing pass for the same close does not ask
                ' again.
                s.opInCorso.closing = True
            Else
                e.Cancel = True
            End If
        End If


    End Sub

    Private Sub bttSalvaImpostazioni_Click(sender As System.Object, e As System.EventArgs) Handles bttSalvaImpostazioni.Click
        For Each setting As iSettings In s.lstISettings
            app.settings.save(app.settings.getKey(setting), setting)
        Next
    End Sub

    ''' <summary>
    ''' Returns True without asking when nothing changed. Cancel is the default button, returns
    ''' False and keeps the user where they were; No returns True without saving; Yes returns the
    ''' outcome of fnSalva.
    ''' </summary>
    Private Function chiediConferma(ByVal messaggio As String) As Boolean

        If Me.isModified() Then
            Dim DialogRisp As MsgBoxResult = Microsoft.VisualBasic.MsgBox(messaggio, MsgBoxStyle.DefaultButton3 Or MsgBoxStyle.Question Or MsgBoxStyle.YesNoCancel, "Attenzione")
            If DialogRisp = MsgBoxResult.Cancel Then
                Return False
            ElseIf DialogRisp = MsgBoxResult.No Then
                Return True
            ElseIf DialogRisp = MsgBoxResult.Yes Then
                Return fnSalva.blnSalvato
            End If
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Clears every lock type, then adds an external lock when the table info says the field is not
    ''' editable for this record, using the message that isEditable fills in.
    ''' </summary>
    Private Sub bloccaUno(ByVal ctlAss As iCtlAssociatoSingoloCampo, ByVal tabUno As String, ByVal idUno As Long)

        ctlAss.fnRimuoviBlocco(enTipoBlocco.tutti)

        Dim msgBloccoEsterno = ""
        'Applica i blocchi esterni
        If Not s.datiInfo.blocchi.isEditable(ctlAss.ndNomeCampo, idUno, s.dati, msgBloccoEsterno) Then
            ctlAss.fnAggiungiBlocco(enTipoBlocco.esterno, msgBloccoEsterno)
        End If

    End Sub

    ''' <summary>
    ''' An empty required-field list leaves each control's flag as it was; otherwise each control is
    ''' required exactly when its field name is in the list.
    ''' </summary>
    Private Sub obbligatoriUno(ByVal ctlAss As iCtlAssociatoSingoloCampo, ByVal tabUno As String, ByVal idUno As Long)

        Dim lstCampiobbligatori As HashSet(Of String) = Me.s.datiInfo.lstCampiObbligatori

        If (lstCampiobbligatori.Count > 0) Then
            If lstCampiobbligatori.Contains(ctlAss.ndNomeCampo) Then
                ctlAss.ndObbligatorio = True
            Else
                ctlAss.ndObbligatorio = False
            End If
        End If


    End Sub

    ''' <summary>
    ''' Recursive walk of the control tree; a control can enter several lists at once. Children of
    ''' multi-record controls are not walked, so their inner controls are not registered.
    ''' </summary>
    Private Sub creaControlliCollection(ByVal controls As System.Windows.Forms.Control.ControlCollection)

        For Each ctrl As Control In controls

            If TypeOf ctrl Is iSettings Then
                Me.s.lstISettings.Add(DirectCast(ctrl, iSettings))
            End If

            If TypeOf ctrl Is iCtlAssociato Then

                ' Gives each bound control a delegate that writes its messages into lblMessaggio.
                DirectCast(ctrl, iCtlAssociato).ndVisualizzaMessaggio = AddressOf visualizzaMessaggio

                s.lstICtlAssociato.Add(DirectCast(ctrl, iCtlAssociato))

                If TypeOf ctrl Is iCtlAssociatoSingoloCampo Then
                    Dim ctlAss As iCtlAssociatoSingoloCampo = DirectCast(ctrl, iCtlAssociatoSingoloCampo)
                    ' The dictionary is keyed by field name with a case-insensitive comparer, so
                    ' two controls whose names differ only by case make Add throw.
                    s.lstICtlAssociatoSingoloCampo.Add(ctlAss.ndNomeCampo, ctlAss)
                End If

                If TypeOf ctrl Is iCtlAssociatoMolti Then
                    Dim ctlMolti As iCtlAssociatoMolti = DirectCast(ctrl, iCtlAssociatoMolti)
                    s.lstICtlAssociatoMolti.Add(ctlMolti)
                End If

            End If

            If ctrl.Controls.Count > 0 Then
                If Not (TypeOf ctrl Is iCtlAssociatoMolti) Then
                    Me.creaControlliCollection(ctrl.Controls)
                End If
            End If

        Next

    End Sub

    Private Sub visualizzaMessaggio(ByVal testo As String)

        lblMessaggio.Text = testo

    End Sub

    ''' <summary>
    ''' Builds VB source lines listing the required fields and the current non-empty field values as
    ''' defaults, and copies them to the clipboard. The local s here is the StringBuilder, and Me.s
    ''' is the form state.
    ''' </summary>
    Private Sub bttGeneraCodice_Click(sender As Object, e As EventArgs) Handles bttGeneraCodice.Click

        Dim s As New Text.StringBuilder

        For Each ctlAss As iCtlAssociatoSingoloCampo In Me.s.lstICtlAssociatoSingoloCampo.Values

            If ctlAss.ndObbligatorio Then
                s.Append("parRis.lstCampiObbligatori.Add(""" & ctlAss.ndNomeCampo & """)" & vbNewLine)
            End If

        Next
        s.Append(vbNewLine)

        For Each ctlAss As iCtlAssociatoSingoloCampo In Me.s.lstICtlAssociatoSingoloCampo.Values

            If Not IsDBNull(ctlAss.ndDr(ctlAss.ndNomeCampo)) Then
                Dim tipoValore As Type = ctlAss.ndDr(ctlAss.ndNomeCampo).GetType
                If tipoValore Is GetType(String) Then
                    Dim valore As String = ctlAss.ndDr(ctlAss.ndNomeCampo)
                    If valore <> "" Then
                        ' Quotes are doubled so the value stays a valid VB string literal, for
                        ' example He said "hi" becomes He said ""hi"".
                        valore = valore.Replace("""", """""")
                        s.Append("parRis.lstDefault.Add(""" & ctlAss.ndNomeCampo & """, """ & valore & """)" & vbNewLine)
                    End If
                ElseIf tipoValore Is GetType(Date) Then
                    Dim valore As Date = ctlAss.ndDr(ctlAss.ndNomeCampo)
                    ' Dates are written as VB # literals, which expect month/day/year order.
                    s.Append("parRis.lstDefault.Add(""" & ctlAss.ndNomeCampo & """, #" & valore.ToString("MM/dd/yyyy") & "#)" & vbNewLine)
                ElseIf tipoValore Is GetType(Boolean) Then
                    Dim valore As Boolean = ctlAss.ndDr(ctlAss.ndNomeCampo)
                    s.Append("parRis.lstDefault.Add(""" & ctlAss.ndNomeCampo & """, " & IIf(valore, "True", "False") & ")" & vbNewLine)
                Else
                    ' Every other type goes through Decimal and is formatted with en-US culture,
                    ' so 3.5 is written with a period whatever the user's locale.
                    Dim valore As Decimal = ctlAss.ndDr(ctlAss.ndNomeCampo)
                    Dim culture As New System.Globalization.CultureInfo("en-US")
                    s.Append("parRis.lstDefault.Add(""" & ctlAss.ndNomeCampo & """, " & valore.ToString(culture) & ")" & vbNewLine)
                End If
            End If
        Next

        Clipboard.SetText(s.ToString)

    End Sub

    Private Sub bttHelp_Click(sender As Object, e As EventArgs) Handles bttHelp.Click

        Me.ndHelpClick()

    End Sub

    ''' <summary>
    ''' Empty overridable hook called by the Help button; derived forms supply the actual help.
    ''' </summary>
    Public Overridable Sub ndHelpClick()
        'vuoto
    End Sub

    ''' <summary>
    ''' Holds the state shared by every method of the form, so subclasses and callers read and
    ''' change one object.
    ''' </summary>
    Public Class clsStato
        Public dati As nsDB.clsDati
        Public datiInfo As nsServer.clsFunzioniCustom.clsInfoTabellaRis

        Public lstISettings As New List(Of iSettings)
        Public lstICtlAssociato As New List(Of iCtlAssociato)
        Public lstICtlAssociatoSingoloCampo As New Dictionary(Of String, iCtlAssociatoSingoloCampo)(New ndGen.clsCaseInsensitiveEqualityComparer)
        Public lstICtlAssociatoMolti As New List(Of iCtlAssociatoMolti)
        Public lstPar As Dictionary(Of String, Object)
        Public lstParClient As Dictionary(Of String, Object)
        Public lstDataSync As New List(Of iDataSync)

        ''' <summary>
        ''' loading is True while data is being bound; closing is True once closing has been
        ''' approved.
        ''' </summary>
        Public opInCorso As New clsOpInCorso

        Public Class clsOpInCorso
            Public loading As Boolean
            Public closing As Boolean

        End Class

        Public ndReadOnly As Boolean
        Public ndTipoOperazione As enTipoOperazione

    End Class

    Public Enum enTipoOperazione As Integer
        modifica
        nuovo
        duplica
    End Enum

End Class
