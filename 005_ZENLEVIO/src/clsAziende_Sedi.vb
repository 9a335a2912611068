' Checks a company's locations (sedi) when they are saved as a group. Deletion and table-info
' hooks add nothing here. The save hook flags every row marked as the registered office (sede
' legale) after the first one it finds.
Imports ns
Imports ns.nsServer_Comm
Imports ns.nsDB
Imports nsServer
Imports nsServer.nsServerModAvvio
Imports nsServer.clsFunzioniCustom

Public Class clsAziende_Sedi
  Implements iOpCustomTabMolti


  Public Sub elimina(ByVal par As clsEliminaPar, ByVal ris As clsEliminaRis, ByVal dati As ns.nsDB.clsDati, ByVal delAllRecord As Boolean) Implements iOpCustomTabMolti.elimina

  End Sub

  Public Sub infoTabella(ByVal par As clsInfoTabellaPar, ByVal ris As clsInfoTabellaRis, ByVal dati As ns.nsDB.clsDati) Implements iOpCustomTabMolti.infoTabella

  End Sub

  Public Sub salva(ByVal par As clsSalvaPar, ByVal ris As clsSalvaRis, ByVal dati As ns.nsDB.clsDati) Implements iOpCustomTabMolti.salva
    Dim flgSedeLegaleTrovata As Boolean = False
    ' With rows A, B and C all flagged, A passes and B and C each get a field error by their own
    ' id. A null flag counts as False through nvl.
    For Each riga As DataRow In dati.lstRecordF(False)
      If nvl(riga("sedeLegale"), False) = True Then
        If flgSedeLegaleTrovata Then
          ris.lstCampiErrori.Add(riga("id"), "sedeLegale", "Solo una sede può essere indicata come 'sede legale'")
        Else
          flgSedeLegaleTrovata = True
        End If

      End If
    Next
  End Sub
End Class
