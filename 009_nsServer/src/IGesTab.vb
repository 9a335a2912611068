' Declares two contracts for per-table custom code. Every method is a Sub taking a parameter
' object, a result object and a clsDati instance, so implementations report outcomes by filling
' ris rather than returning values. iOpCustomTabUno has three save and three delete variants;
' iOpCustomTabMolti has one of each.
Imports System.Data.OleDb
Imports ns.nsDB
Imports ns.nsSession

Public Interface iOpCustomTabUno
	Sub infoTabella(ByVal par As clsFunzioniCustom.clsInfoTabellaPar, ByVal ris As clsFunzioniCustom.clsInfoTabellaRis, ByVal dati As clsDati)
	Sub salva(ByVal par As clsFunzioniCustom.clsSalvaPar, ByVal ris As clsFunzioniCustom.clsSalvaRis, ByVal dati As clsDati)
       ''' <summary>
       ''' salva2 and salvaAfter share salva's exact signature, so an implementation can tell the
       ''' three apart only by which member is called.
       ''' </summary>
       Sub salva2(ByVal par As clsFunzioniCustom.clsSalvaPar, ByVal ris As clsFunzioniCustom.clsSalvaRis, ByVal dati As clsDati)
       Sub salvaAfter(ByVal par As clsFunzioniCustom.clsSalvaPar, ByVal ris As clsFunzioniCustom.clsSalvaRis, ByVal dati As clsDati)
       Sub elimina(ByVal par As clsFunzioniCustom.clsEliminaPar, ByVal ris As clsFunzioniCustom.clsEliminaRis, ByVal dati As clsDati)
       Sub elimina2(ByVal par As clsFunzioniCustom.clsEliminaPar, ByVal ris As clsFunzioniCustom.clsEliminaRis, ByVal dati As clsDati)
       Sub eliminaAfter(ByVal par As clsFunzioniCustom.clsEliminaPar, ByVal ris As clsFunzioniCustom.clsEliminaRis, ByVal dati As clsDati)
End Interface

Public Interface iOpCustomTabMolti
	Sub infoTabella(ByVal par As clsFunzioniCustom.clsInfoTabellaPar, ByVal ris As clsFunzioniCustom.clsInfoTabellaRis, ByVal dati As clsDati)
	Sub salva(ByVal par As clsFunzioniCustom.clsSalvaPar, ByVal ris As clsFunzioniCustom.clsSalvaRis, ByVal dati As clsDati)
	''' <summary>
	''' delAllRecord is the only argument that differs from the single-table elimina.
	''' </summary>
	Sub elimina(ByVal par As clsFunzioniCustom.clsEliminaPar, ByVal ris As clsFunzioniCustom.clsEliminaRis, ByVal dati As clsDati, ByVal delAllRecord As Boolean)
End Interface
