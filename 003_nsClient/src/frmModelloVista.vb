Public Class frmModelloVista

    Public Class clsStatoModelloVista

        Public Class clsOpInCorso
            Public loading As Boolean
        End Class

        Public opInCorso As New clsOpInCorso

        Public blnFormRicerca As Boolean
        Public fltFormRicerca As ns.iFilter
        Public parametro As Object

    End Class
    ''' <summary>
    ''' Search-mode state. When blnFormRicerca is True, a double-click closes the form with OK
    ''' instead of opening the edit form.
    ''' </summary>
    Public s As New clsStatoModelloVista

    Private _frmModType As Type
    Private _nomeTabella As String
    Public WithEvents dgv As nsControls.clsGriglia

    Private WithEvents _mnu As tlsMenuVista
    'Inizializzazioni al caricamento del form
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        'Se l'utente è in modalità design ritorno e basta
        If DesignMode = True Then
            ' Returning here keeps fnInitialize, and the data setup of subclasses, from running
            ' inside the designer.
            Exit Sub
        End If

        ' loading is True only while fnInitialize runs.
        s.opInCorso.loading = True

        fnInitialize()

        s.opInCorso.loading = False

    End Sub

    ''' <summary>
    ''' Override this to set ndNomeTabella and frmModType and to call fnInitializeControls.
    ''' </summary>
    Protected Overridable Sub fnInitialize()

    End Sub

    Protected Sub fnInitializeControls(ByVal dgv As nsControls.clsGriglia, ByVal containerFilter As Control, ByVal mnu As tlsMenuVista)
        ' dgv must be set before the filter controls are wired, since fnFilterChanged does nothing
        ' while dgv is Nothing.
        Me.dgv = dgv
        Me._mnu = mnu

        'Se è stato impostato un filtro lo assegno alla griglia 
        If IsNothing(s.fltFormRicerca) = False Then
            ' The key is a fresh Object, so no filter control can pass the same key.
            dgv.ndDataSource.setFilter(New Object, s.fltFormRicerca)
        End If

        'Inizializzo i vari filtri sui controlli
        fnInitializeFilterControls(containerFilter.Controls)

    End Sub

    ''' <summary>
    ''' Walks nested containers. A control that implements iCtlFilter is never descended into. Each
    ''' call adds another handler, so wiring twice refreshes twice per change.
    ''' </summary>
    Private Sub fnInitializeFilterControls(ByVal controls As Control.ControlCollection)
        For Each ctl As Control In controls
            If TypeOf ctl Is nsControls.iCtlFilter Then
                'Inizializzo il filtro assegnato alla collection sorgente dati principale della griglia
                If IsNothing(dgv) = False Then
                    ' The control itself is the filter key. fnFilterChanged passes the same
                    ' sender, so the later value lands under that key.
                    dgv.ndDataSource.setFilter(ctl, DirectCast(ctl, nsControls.iCtlFilter).ndFilter)
                End If

                'Imposto la funzione che verrà eseguita se viene cambiato il valore del filtro
                AddHandler DirectCast(ctl, nsControls.iCtlFilter).evFilterChanged, AddressOf fnFilterChanged

            Else
                'Inizializzo i controlli annidati
                If ctl.Controls.Count > 0 Then
                    fnInitializeFilterControls(ctl.Controls)
                End If
            End If
        Next

    End Sub

    Public Overridable Sub ndActivate()
    End Sub

    ''' <summary>
    ''' Nothing unless overridden. It is passed to new, edit and delete calls.
    ''' </summary>
    Public Overridable ReadOnly Property lstPar() As Dictionary(Of String, Object)
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Nome della tabella che verrà presa come riferimento nella vista
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property ndNomeTabella() As String
        Get
            ' VB string comparison treats Nothing as "", so an unset name also throws.
            If _nomeTabella = "" Then
                Throw New Exception("Impostare la proprietà ndNomeTabella")
            End If
            Return _nomeTabella
        End Get
        Set(ByVal value As String)
            _nomeTabella = value
        End Set
    End Property

    ''' <summary>
    ''' Tipologia del form modifica corrispondente alla maschera vista
    ''' </summary>
    Protected Property frmModType() As Type
        Get
            If IsNothing(_frmModType) Then
                ' Menu new and edit need this. The double-click path checks the field directly to
                ' avoid this exception.
                Throw New Exception("Assegnare un valore alla variabile frmMod")
            End If
            Return _frmModType
        End Get
        Set(ByVal value As Type)
            _frmModType = value
        End Set
    End Property

    Private Sub _mnu_evNuovoClick() Handles _mnu.evNuovoClick
        fnMnuNuovoClick()
    End Sub

    ''' <summary>
    ''' Apertura di una nuova maschera
    ''' </summary>
    Protected Overridable Sub fnMnuNuovoClick()
        ' The data source is cast to iDataSync. A source that doesn't implement it makes
        ' DirectCast throw.
        app.frm.fnApriFormMod_Nuovo(ndNomeTabella, frmModType, lstPar, DirectCast(dgv.ndDataSource, nsControls.iDataSync), Me, False, Nothing)
    End Sub

    Private Sub _mnu_evImportaClick() Handles _mnu.evImportaClick
        fnMnuImportaClick()
    End Sub

    Protected Overridable Sub fnMnuImportaClick()

    End Sub

    Private Sub _mnu_evEliminaClick() Handles _mnu.evEliminaClick
        fnMnuEliminaClick()
    End Sub

    ''' <summary>
    ''' Eliminazione record selezionato nella griglia
    ''' </summary>
    Protected Overridable Sub fnMnuEliminaClick()
        Dim id As Long
        Dim ris As nsServer.clsFunzioniCustom.clsEliminaRis

        'Richiedo l'id dell'elemento da eliminare
        id = dgv.getSelectedId()

        'Se l'id è diverso da -1 richiedo l'eliminazione
        If id <> -1 Then
            ' An id of -1 is treated as no selection and never reaches the server.
            ris = modAvvio.RO.fnDeleteRecord(ndNomeTabella, id, lstPar)

            'Se l'eliminazione è andata a buon fine aggiorno il dataSource
            'Altrimenti visualizzo il messaggio restituito dal server
            If ris.esitoElimina <> nsServer.clsFunzioniCustom.enEsitoElimina.eseguita Then
                ' The grid is synced only when the result is eseguita. Otherwise the server
                ' message is shown.
                MsgBox("Eliminazione fallita: " & ris.msg, vbExclamation, "Attenzione")
            Else
                fnDataSync(id)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Invio notifica di aggiornamento datasource, da richiamare dopo eliminazione record o modifica record
    ''' </summary>
    ''' <param name="id">Identificativo dell'elemento</param>
    Protected Overridable Sub fnDataSync(ByVal id As Long)
        ' The sync type sent is always elimina, whatever the caller.
        DirectCast(dgv.ndDataSource, nsControls.iDataSync).fnDataSync(nsControls.enDataSyncType.elimina, id)
    End Sub

    Private Sub _mnu_evModificaClick() Handles _mnu.evModificaClick
        fnMnuModificaClick()
    End Sub

    ''' <summary>
    ''' Apertura della maschera in modifica
    ''' </summary>
    Protected Overridable Sub fnMnuModificaClick()
        Dim id As Long

        id = dgv.getSelectedId()

        ' With no selected row, nothing is opened.
        If id = -1 Then Exit Sub

        Me.fnApriFormMod_Modifica(id, dgv.getSelectedRowIndex)

    End Sub

    ''' <summary>
    ''' Apre un maschera in modifica su un elemento selezionato nella griglia
    ''' </summary>
    Protected Overridable Sub fnApriFormMod_Modifica(ByVal id As Long, ByVal rowIndex As Integer)
        'Richiamo l'apertura del form maschera (modifica)
        app.frm.fnApriFormMod_Modifica(ndNomeTabella, id, frmModType, False, lstPar, dgv.ndDataSource, Me, False, Nothing)

    End Sub

    Private Sub _dgv_evDoubleClickRecord(ByVal sender As Object, ByVal e As nsControls.clsGriglia.clsDoubleClickRecordEventArgs) Handles dgv.evDoubleClickRecord
        fnDgvDoubleClick(e)
    End Sub

    Protected Overridable Sub fnDgvDoubleClick(ByVal e As nsControls.clsGriglia.clsDoubleClickRecordEventArgs)
        'Verifico se il form viene utilizzato in modalità ricerca o no
        If s.blnFormRicerca = True Then
            ' A search dialog ends with OK on any double-clicked record.
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            'Apro la maschera solo se è stato impostato un valore sulla variabile frmMod
            If IsNothing(_frmModType) = False Then
                Me.fnApriFormMod_Modifica(e.id, e.rowIndex)
            End If
        End If
    End Sub

    Private Sub _mnu_evDocumentiClick() Handles _mnu.evDocumentiClick
        'Apro maschera vista Documenti
        fnMnuDocumentiClick()
    End Sub

    Protected Overridable Sub fnMnuDocumentiClick()
        'Dichiarazione variabili
        Dim id As Long

        'Richiedo l'id dell'elemento
        id = dgv.getSelectedId()

        'Se l'id è diverso da -1 richiedo l'apertura della maschera
        If id <> -1 Then
            ' Link column is "id_" plus the table name, e.g. table "clienti" gives "id_clienti".
            fnApriFormVista_Documenti(id, "id_" & ndNomeTabella, "", GetType(frmVDocumenti), True, Nothing)
        End If
    End Sub

    Protected Overridable Sub fnApriFormVista_Documenti(ByVal idRiferimento As Long, ByVal nameColRiferimento As String, ByVal tipoDocumento As String, ByVal frmVDocumentiType As Type, ByVal showDialog As Boolean, ByVal lstPar As Dictionary(Of String, Object))

        'Dichiarazione variabili
        Dim lstPar_frmDoc As Dictionary(Of String, Object)

        'Compilo la lista con i parametri 
        lstPar_frmDoc = ns._string.ndToDictionary("idRiferimento", idRiferimento)
        ' Dictionary.Add throws ArgumentException on a key already present.
        lstPar_frmDoc.Add("nameColRiferimento", nameColRiferimento)
        lstPar_frmDoc.Add("tipoDocumento", tipoDocumento)

        'Copio nella lista eventuali ulteriori parametri passati alla funzione
        If Not IsNothing(lstPar) Then
            For Each v As KeyValuePair(Of String, Object) In lstPar
                ' A caller entry named idRiferimento, nameColRiferimento or tipoDocumento makes
                ' Add throw rather than override.
                lstPar_frmDoc.Add(v.Key, v.Value)
            Next
        End If

        'Richiamo l'apertura del form vista documenti
        app.frm.fnApriFormVista(Nothing, frmVDocumentiType, lstPar_frmDoc, Me, showDialog)
    End Sub

    Protected Overridable Sub fnFilterChanged(ByVal sender As nsControls.iCtlFilter, ByVal e As EventArgs)
        'Assegno il filtro ed aggiorno la griglia solo se è stato già definito l'oggetto dgv
        If IsNothing(dgv) = False Then
            dgv.ndDataSource.setFilter(sender, sender.ndFilter)
            ' The grid refreshes after every single filter change.
            dgv.fnRefresh()
        End If
    End Sub

    Private Sub _mnu_evStampaClick() Handles _mnu.evStampaClick
        'Stampa dell'elemento selezionato nella griglia
        fnMnuStampaClick()
    End Sub

    Protected Overridable Sub fnMnuStampaClick()
    End Sub

    Private Sub _mnu_evDuplicaClick() Handles _mnu.evDuplicaClick
        fnMnuDuplicaClick()
    End Sub

    Protected Overridable Sub fnMnuDuplicaClick()
    End Sub

    Private Sub _mnu_evHelpClick() Handles _mnu.evHelpClick
        fnMnuHelpClick()
    End Sub

    Protected Overridable Sub fnMnuHelpClick()
    End Sub

End Class
