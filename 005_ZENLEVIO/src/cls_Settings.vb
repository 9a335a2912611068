' Fills the single-record hook interface for settings with empty bodies. The framework can call
' each hook, but none of them changes defaults, validation or deletion behaviour.
Imports ns
Imports ns.nsServer_Comm
Imports ns.nsDB
Imports nsServer
Imports nsServer.nsServerModAvvio
Imports nsServer.clsFunzioniCustom

Public Class cls_Settings
  Implements iOpCustomTabUno

  ''' <summary>
  ''' ris stays empty, so deletions go ahead unless another layer objects.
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
  ''' No checks are added, so any values reach the save unchanged by this class.
  ''' </summary>
  Public Sub salva(ByVal par As clsSalvaPar, ByVal ris As clsSalvaRis, ByVal dati As ns.nsDB.clsDati) Implements iOpCustomTabUno.salva

  End Sub

  Public Sub salva2(ByVal par As clsSalvaPar, ByVal ris As clsSalvaRis, ByVal dati As ns.nsDB.clsDati) Implements iOpCustomTabUno.salva2

  End Sub

  Public Sub salvaAfter(ByVal par As clsSalvaPar, ByVal ris As clsSalvaRis, ByVal dati As ns.nsDB.clsDati) Implements iOpCustomTabUno.salvaAfter

  End Sub
End Class
