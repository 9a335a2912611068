Imports ns
Imports ns.nsServer_Comm
Imports ns.nsDB
Imports nsServer
Imports nsServer.nsServerModAvvio
Imports nsServer.clsFunzioniCustom

''' <summary>
''' Every hook is left empty, so these records get no defaults, required fields or checks from this
''' class when saved or deleted.
''' </summary>
Public Class clsDefaultValue
  Implements iOpCustomTabUno

  ''' <summary>
  ''' Returns at once without reading par or dati, so ris keeps whatever state the caller gave it.
  ''' </summary>
  Public Sub elimina(ByVal par As clsEliminaPar, ByVal ris As clsEliminaRis, ByVal dati As ns.nsDB.clsDati) Implements iOpCustomTabUno.elimina

  End Sub

  ''' <summary>
  ''' Same as elimina: the body is empty and none of the three arguments is read or changed.
  ''' </summary>
  Public Sub elimina2(ByVal par As clsEliminaPar, ByVal ris As clsEliminaRis, ByVal dati As ns.nsDB.clsDati) Implements iOpCustomTabUno.elimina2

  End Sub

  ''' <summary>
  ''' Runs no code, so no extra work is done here for the record.
  ''' </summary>
  Public Sub eliminaAfter(ByVal par As clsEliminaPar, ByVal ris As clsEliminaRis, ByVal dati As ns.nsDB.clsDati) Implements iOpCustomTabUno.eliminaAfter

  End Sub

  ''' <summary>
  ''' Leaves ris untouched, so this class puts no table information into it.
  ''' </summary>
  Public Sub infoTabella(ByVal par As clsInfoTabellaPar, ByVal ris As clsInfoTabellaRis, ByVal dati As ns.nsDB.clsDati) Implements iOpCustomTabUno.infoTabella
  End Sub

  ''' <summary>
  ''' Puts nothing into ris and does not change dati.
  ''' </summary>
  Public Sub salva(ByVal par As clsSalvaPar, ByVal ris As clsSalvaRis, ByVal dati As ns.nsDB.clsDati) Implements iOpCustomTabUno.salva

  End Sub

  ''' <summary>
  ''' Empty like salva, so both members behave the same.
  ''' </summary>
  Public Sub salva2(ByVal par As clsSalvaPar, ByVal ris As clsSalvaRis, ByVal dati As ns.nsDB.clsDati) Implements iOpCustomTabUno.salva2

  End Sub

  ''' <summary>
  ''' Returns without touching any argument.
  ''' </summary>
  Public Sub salvaAfter(ByVal par As clsSalvaPar, ByVal ris As clsSalvaRis, ByVal dati As ns.nsDB.clsDati) Implements iOpCustomTabUno.salvaAfter

  End Sub

End Class
