Imports ns.nsDB

''' <summary>Scrive un messaggio (es. nella barra di stato del form).</summary>
Public Delegate Sub delVisualizzaMessaggio(ByVal testo As String)

''' <summary>
''' Controllo legato ai dati di un form di modifica (clsDati); frmModelloMod li pilota nell'ordine
''' fnInitialize, fnAssocia, setValoriIniziali, fnAggiornaAspetto, ndAggAutomatico=True, onAssociaAllControlEnd.
''' </summary>
Public Interface iCtlAssociato
    Sub fnInitialize(ByVal dati As clsDati, ByVal datiInfo As clsDatiInfo)
    WriteOnly Property ndVisualizzaMessaggio As delVisualizzaMessaggio
    Sub onAssociaAllControlEnd()
    ReadOnly Property isModified As Boolean
    ''' <summary>True: ogni modifica è scritta subito nel record e segnalata.</summary>
    Property ndAggAutomatico As Boolean
    Sub setValoriIniziali()
    Sub fnAggiornaAspetto(ByVal tipo As enAggiornaAspetto)
    ''' <summary>Mai Nothing: senza errori torna tipo nessuno.</summary>
    Function getErr() As clsErrore
    Sub fnClearErr()
End Interface

''' <summary>Controllo legato a una colonna (ndNomeCampo, il Name del controllo) di un record.</summary>
Public Interface iCtlAssociatoSingoloCampo
    Inherits iCtlAssociato
    ReadOnly Property ndNomeCampo As String
    ReadOnly Property ndDr As DataRow
    Property ndObbligatorio As Boolean
    Sub fnAssocia(ByVal dati As clsDati, ByVal nomeTabella As String, ByVal idxRecord As Integer, ByVal idRecord As Long)
    Sub fnAggiungiBlocco(ByVal tipo As enTipoBlocco, ByVal motivo As String)
    Sub fnRimuoviBlocco(ByVal tipo As enTipoBlocco)
    Sub setErr(ByVal err As clsErrore)
End Interface

''' <summary>Controllo legato a una tabella figlia (dati.lstTabelleMolti).</summary>
Public Interface iCtlAssociatoMolti
    Inherits iCtlAssociato
    Property ndReadOnly As Boolean
    Sub fnAssocia(ByVal dati As clsDati, ByVal datiInfo As clsDatiInfo)
    Sub setErrEsterni(ByVal lst As clsLstErrori, ByVal blnAggiungi As Boolean)
End Interface

''' <summary>Controllo che salva il proprio aspetto (es. larghezza colonne) come byte.</summary>
Public Interface iSettings
    Function get_settings(ByVal admin As Boolean) As Byte()
    ''' <summary>value: byte() oppure Nothing/DBNull se non c'è nulla di salvato.</summary>
    Sub set_settings(ByVal admin As Boolean, ByVal value As Object)
End Interface

''' <summary>Gestore delle impostazioni (implementato dal client: clsSettingsGest).</summary>
Public Interface iSettingsGest
    Function getKey(ByVal ctl As Control) As String
    Sub save(ByVal key As String, ByVal obj As iSettings)
    Sub load(ByVal key As String, ByVal obj As iSettings, Optional ByVal onlyAdmin As Boolean = False)
End Interface

''' <summary>Riceve la notifica di un record creato, modificato o eliminato.</summary>
Public Interface iDataSync
    Sub fnDataSync(ByVal type As enDataSyncType, ByVal id As Long)
End Interface

''' <summary>Sorgente dati di una griglia lista (clsGriglia); i filtri sono uno per chiave, in and.</summary>
Public Interface iDataSource
    Sub setFilter(ByVal key As Object, ByVal filter As ns.iFilter)
    Sub setOrderBy(ByVal orderBy As String)
    Sub fnRefresh()
    ReadOnly Property ndDt As DataTable
    Event evDataChanged(ByVal sender As Object, ByVal e As EventArgs)
End Interface

''' <summary>Controllo filtro nel pannello di un form lista.</summary>
Public Interface iCtlFilter
    ReadOnly Property ndFilter As ns.iFilter
    Event evFilterChanged(ByVal sender As iCtlFilter, ByVal e As EventArgs)
End Interface
