' Binds a many-row table to the custom hook interface without adding anything. infoTabella,
' elimina and salva are all empty, so no defaults, required fields or save checks are declared.
' The empty bodies exist only to satisfy the interface.
Imports ns.nsDB
Imports nsControls
Imports System.Data.SqlClient
Imports nsServer

Public Class clsFormulari_Scarichi
    Implements iOpCustomTabMolti
    Sub infoTabella(par As nsServer.clsFunzioniCustom.clsInfoTabellaPar, ris As nsServer.clsFunzioniCustom.clsInfoTabellaRis, dati As ns.nsDB.clsDati) Implements nsServer.iOpCustomTabMolti.infoTabella
    End Sub

    Sub elimina(par As nsServer.clsFunzioniCustom.clsEliminaPar, ris As nsServer.clsFunzioniCustom.clsEliminaRis, dati As ns.nsDB.clsDati, delAllRecord As Boolean) Implements nsServer.iOpCustomTabMolti.elimina

    End Sub

    Sub salva(par As nsServer.clsFunzioniCustom.clsSalvaPar, ris As nsServer.clsFunzioniCustom.clsSalvaRis, dati As ns.nsDB.clsDati) Implements nsServer.iOpCustomTabMolti.salva
    End Sub
End Class
