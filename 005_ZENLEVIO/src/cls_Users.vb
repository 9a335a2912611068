' Sets up the single-record hooks for users. New users get both role flags defaulted to False.
' After each save the user list is passed to remObject for an update. Deletion and the main save
' hooks add no rules.
Imports ns
Imports ns.nsServer_Comm
Imports ns.nsDB
Imports nsServer
Imports nsServer.nsServerModAvvio
Imports nsServer.clsFunzioniCustom

Public Class cls_Users
  Implements iOpCustomTabUno

  Public Sub elimina(ByVal par As clsEliminaPar, ByVal ris As clsEliminaRis, ByVal dati As ns.nsDB.clsDati) Implements iOpCustomTabUno.elimina

  End Sub

  Public Sub elimina2(ByVal par As clsEliminaPar, ByVal ris As clsEliminaRis, ByVal dati As ns.nsDB.clsDati) Implements iOpCustomTabUno.elimina2

  End Sub

  Public Sub eliminaAfter(ByVal par As clsEliminaPar, ByVal ris As clsEliminaRis, ByVal dati As ns.nsDB.clsDati) Implements iOpCustomTabUno.eliminaAfter

  End Sub

  Public Sub infoTabella(ByVal par As clsInfoTabellaPar, ByVal ris As clsInfoTabellaRis, ByVal dati As ns.nsDB.clsDati) Implements iOpCustomTabUno.infoTabella
    ' Defaults avoid null flags on new rows, so both roles start unset until chosen.
    ris.lstDefault.Add("flgSegreteria", False)
    ris.lstDefault.Add("flgAgente", False)
  End Sub

  Public Sub salva(ByVal par As clsSalvaPar, ByVal ris As clsSalvaRis, ByVal dati As ns.nsDB.clsDati) Implements iOpCustomTabUno.salva

  End Sub

  Public Sub salva2(ByVal par As clsSalvaPar, ByVal ris As clsSalvaRis, ByVal dati As ns.nsDB.clsDati) Implements iOpCustomTabUno.salva2

  End Sub

  Public Sub salvaAfter(ByVal par As clsSalvaPar, ByVal ris As clsSalvaRis, ByVal dati As ns.nsDB.clsDati) Implements iOpCustomTabUno.salvaAfter
    ' This call sits in salvaAfter rather than salva, so it follows the save step. par.t is passed
    ' as it stands.
    remObject.fnAggiornaListaUtenti(par.t)
  End Sub
End Class
