' Holds the hooks for the transport document header table. infoTabella declares today's date as
' the default for data and lists five required fields. For a new record that is not yet being
' saved, it also blanks protocollo and resets data. salva then rejects a protocollo that another
' row already uses in the same calendar year of data. The remaining hooks are empty.
Imports ns.nsDB
Imports System.Data.SqlClient
Imports nsServer

Public Class clsDdt
    Implements iOpCustomTabUno
    Sub infoTabella(par As nsServer.clsFunzioniCustom.clsInfoTabellaPar, ris As nsServer.clsFunzioniCustom.clsInfoTabellaRis, dati As ns.nsDB.clsDati) Implements nsServer.iOpCustomTabUno.infoTabella
        With ris
            .lstDefault.Add("data", Now.Date)
            .lstCampiObbligatori.Add("data")
            .lstCampiObbligatori.Add("protocollo")
            .lstCampiObbligatori.Add("ls_trasportoACuraDi")
            .lstCampiObbligatori.Add("ls_causaleTrasporto")
            .lstCampiObbligatori.Add("id_Aziende__Des")
        End With

        ' This runs only while a new record is being prepared, not on save. It clears protocollo
        ' and resets data to today, so the form starts with no number and the current date.
        If par.tipoOperazione = clsFunzioniCustom.enTipoOperazione.nuovo Then
            If par.blnSalva = False Then
                dati.record("protocollo") = DBNull.Value
                dati.record("data") = Now.Date
            End If
        End If
    End Sub

    Sub salva(par As nsServer.clsFunzioniCustom.clsSalvaPar, ris As nsServer.clsFunzioniCustom.clsSalvaRis, dati As ns.nsDB.clsDati) Implements nsServer.iOpCustomTabUno.salva
        'VERIFICA PROTOCOLLO
        Dim num As Integer
        Using cn = db.fnOpenCn()
            ' The check excludes the record's own id, so re-saving an unchanged record does not
            ' count itself. It is also limited to the year of data. For example, protocollo 5
            ' clashes with a row numbered 5 from the same year, but not with one from the year
            ' before.
            Using cmd As New SqlCommand("Select count (*) from " & dati.nomeTabella & " where protocollo=@protocollo and year(data)=@anno and id<>@id", cn)
                cmd.Parameters.AddWithValue("@protocollo", dati.record("protocollo"))
                cmd.Parameters.AddWithValue("@anno", Year(dati.record("data")))
                cmd.Parameters.AddWithValue("@id", dati.id)
                num = CInt(cmd.ExecuteScalar())
            End Using
        End Using
        ' The error is attached to the protocollo field. Nothing is written to the database here;
        ' the hook only reports the clash through ris.
        If num > 0 Then
            ris.lstCampiErrori.Add(dati.id, "protocollo", "Protocollo già utilizzato", False)
            Exit Sub
        End If
    End Sub

    Sub salva2(par As nsServer.clsFunzioniCustom.clsSalvaPar, ris As nsServer.clsFunzioniCustom.clsSalvaRis, dati As ns.nsDB.clsDati) Implements nsServer.iOpCustomTabUno.salva2
    End Sub

    Sub salvaAfter(par As nsServer.clsFunzioniCustom.clsSalvaPar, ris As nsServer.clsFunzioniCustom.clsSalvaRis, dati As ns.nsDB.clsDati) Implements nsServer.iOpCustomTabUno.salvaAfter
    End Sub

    Sub elimina(par As nsServer.clsFunzioniCustom.clsEliminaPar, ris As nsServer.clsFunzioniCustom.clsEliminaRis, dati As ns.nsDB.clsDati) Implements nsServer.iOpCustomTabUno.elimina
    End Sub

    Sub elimina2(par As nsServer.clsFunzioniCustom.clsEliminaPar, ris As nsServer.clsFunzioniCustom.clsEliminaRis, dati As ns.nsDB.clsDati) Implements nsServer.iOpCustomTabUno.elimina2
    End Sub

    Sub eliminaAfter(par As nsServer.clsFunzioniCustom.clsEliminaPar, ris As nsServer.clsFunzioniCustom.clsEliminaRis, dati As ns.nsDB.clsDati) Implements nsServer.iOpCustomTabUno.eliminaAfter
    End Sub



End Class
