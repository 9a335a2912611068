' Validates the article rows of a transport document. infoTabella marks articolo and quantita as
' required. salva walks the rows and flags each one whose quantity is not positive.
Imports ns.nsDB
Imports nsControls
Imports System.Data.SqlClient
Imports nsServer

Public Class clsDdt_articoli
    Implements iOpCustomTabMolti
    Sub infoTabella(par As nsServer.clsFunzioniCustom.clsInfoTabellaPar, ris As nsServer.clsFunzioniCustom.clsInfoTabellaRis, dati As ns.nsDB.clsDati) Implements nsServer.iOpCustomTabMolti.infoTabella
        With ris
            .lstCampiObbligatori.Add("articolo")
            .lstCampiObbligatori.Add("quantita")
        End With
    End Sub

    Sub elimina(par As nsServer.clsFunzioniCustom.clsEliminaPar, ris As nsServer.clsFunzioniCustom.clsEliminaRis, dati As ns.nsDB.clsDati, delAllRecord As Boolean) Implements nsServer.iOpCustomTabMolti.elimina

    End Sub

    Sub salva(par As nsServer.clsFunzioniCustom.clsSalvaPar, ris As nsServer.clsFunzioniCustom.clsSalvaRis, dati As ns.nsDB.clsDati) Implements nsServer.iOpCustomTabMolti.salva
        For Each row In dati.lstRecordF(False)
            ' nvl turns a null quantity into 0. A missing quantity is therefore flagged just like
            ' zero or a negative value. Each error is keyed on that row's own id, so several rows
            ' can be reported at once.
            If _object.nvl(row("quantita"), 0) <= 0 Then
                ris.lstCampiErrori.Add(row("id"), "quantita", "Il valore deve essere maggiore di zero", False)
            End If
        Next
    End Sub
End Class
