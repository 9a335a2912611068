' Supplies the per-record hooks of the one-record table interface for this table. Only infoTabella
' has a body. It registers False as the default for the three flags destinatario, trasportatore
' and intermediario. The save and delete hooks are empty, so they add no checks or changes.
Imports ns.nsDB
Imports nsServer

Public Class clsAziende
    Implements iOpCustomTabUno

    ''' <summary>
    ''' The save and delete hooks are left empty, but each one must exist because the interface
    ''' requires every member to be implemented.
    ''' </summary>
    Sub elimina(par As nsServer.clsFunzioniCustom.clsEliminaPar, ris As nsServer.clsFunzioniCustom.clsEliminaRis, dati As ns.nsDB.clsDati) Implements nsServer.iOpCustomTabUno.elimina
    End Sub

    Sub elimina2(par As nsServer.clsFunzioniCustom.clsEliminaPar, ris As nsServer.clsFunzioniCustom.clsEliminaRis, dati As ns.nsDB.clsDati) Implements nsServer.iOpCustomTabUno.elimina2
    End Sub

    Sub eliminaAfter(par As nsServer.clsFunzioniCustom.clsEliminaPar, ris As nsServer.clsFunzioniCustom.clsEliminaRis, dati As ns.nsDB.clsDati) Implements nsServer.iOpCustomTabUno.eliminaAfter
    End Sub

    Sub infoTabella(par As nsServer.clsFunzioniCustom.clsInfoTabellaPar, ris As nsServer.clsFunzioniCustom.clsInfoTabellaRis, dati As ns.nsDB.clsDati) Implements nsServer.iOpCustomTabUno.infoTabella
        With ris
            .lstDefault.Add("destinatario", False)
            .lstDefault.Add("trasportatore", False)
            .lstDefault.Add("intermediario", False)

        End With
    End Sub

    Sub salva(par As nsServer.clsFunzioniCustom.clsSalvaPar, ris As nsServer.clsFunzioniCustom.clsSalvaRis, dati As ns.nsDB.clsDati) Implements nsServer.iOpCustomTabUno.salva
    End Sub

    Sub salva2(par As nsServer.clsFunzioniCustom.clsSalvaPar, ris As nsServer.clsFunzioniCustom.clsSalvaRis, dati As ns.nsDB.clsDati) Implements nsServer.iOpCustomTabUno.salva2
    End Sub

    Sub salvaAfter(par As nsServer.clsFunzioniCustom.clsSalvaPar, ris As nsServer.clsFunzioniCustom.clsSalvaRis, dati As ns.nsDB.clsDati) Implements nsServer.iOpCustomTabUno.salvaAfter
    End Sub
End Class
