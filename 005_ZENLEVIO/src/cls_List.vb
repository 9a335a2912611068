' Connects the table to the single-record hook interface with every hook left empty. Deletions,
' saves and table info therefore pass through with no added defaults, checks or follow-up actions.
Imports ns
Imports ns.nsServer_Comm
Imports ns.nsDB
Imports nsServer
Imports nsServer.nsServerModAvvio
Imports nsServer.clsFunzioniCustom

Public Class cls_List
  Implements iOpCustomTabUno
  ''' <summary>
  ''' ris is never touched, so no delete errors can come from this class.
  ''' </summary>
  Public Sub elimina(ByVal par As clsEliminaPar, ByVal ris As clsEliminaRis, ByVal dati As ns.nsDB.clsDati) Implements iOpCustomTabUno.elimina

  End Sub

  Public Sub elimina2(ByVal par As clsEliminaPar, ByVal ris As clsEliminaRis, ByVal dati As ns.nsDB.clsDati) Implements iOpCustomTabUno.elimina2

  End Sub

  Public Sub eliminaAfter(ByVal par As clsEliminaPar, ByVal ris As clsEliminaRis, ByVal dati As ns.nsDB.clsDati) Implements iOpCustomTabUno.eliminaAfter

  End Sub

  Public Sub infoTabella(ByVal par As clsInfoTabellaPar, ByVal ris As clsInfoTabellaRis, ByVal dati As ns.nsDB.clsDati) Implements iOpCustomTabUno.infoTabella

  End Sub

  ''' <summary>
  ''' Saves get no field errors or required fields from here.
  ''' </summary>
  Public Sub salva(ByVal par As clsSalvaPar, ByVal ris As clsSalvaRis, ByVal dati As ns.nsDB.clsDati) Implements iOpCustomTabUno.salva

  End Sub

  Public Sub salva2(ByVal par As clsSalvaPar, ByVal ris As clsSalvaRis, ByVal dati As ns.nsDB.clsDati) Implements iOpCustomTabUno.salva2

  End Sub

  Public Sub salvaAfter(ByVal par As clsSalvaPar, ByVal ris As clsSalvaRis, ByVal dati As ns.nsDB.clsDati) Implements iOpCustomTabUno.salvaAfter

  End Sub
End Class
