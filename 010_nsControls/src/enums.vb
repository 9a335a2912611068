''' <summary>
''' Tipo di errore di un controllo associato. errore, ERR_ERRORE e bloccante sono lo stesso errore
''' (valore non valido o campo obbligatorio vuoto: impedisce il salvataggio); esterno è un errore
''' segnalato dal server dopo un salvataggio, che fnClearErr toglie.
''' </summary>
Public Enum enTipoErrore
    nessuno = 0
    bloccante = 1
    errore = bloccante
    ERR_ERRORE = bloccante
    esterno = 2
End Enum

''' <summary>
''' Motivo per cui un controllo non è modificabile; tutti vale solo per fnRimuoviBlocco (toglie ogni blocco).
''' </summary>
Public Enum enTipoBlocco
    tutti = 0
    [readOnly] = 1
    esterno = 2
    sistema = 3
    supervisore = 4
    sola_lettura = 5
End Enum

''' <summary>
''' Cosa ridisegnare in fnAggiornaAspetto; i controlli ridisegnano sempre tutto.
''' </summary>
Public Enum enAggiornaAspetto
    none = 0
    [error] = 1
    tutto = 2
    Libero = 3
End Enum

''' <summary>
''' Tipo di sincronizzazione di una lista dopo un salvataggio o una eliminazione; stessi valori di
''' ns.enDataSyncType (deleted=1, created=2, modified=3).
''' </summary>
Public Enum enDataSyncType
    deleted = 1
    elimina = deleted
    DELETE = deleted
    created = 2
    INSERT = created
    modified = 3
    UPDATE = modified
End Enum
