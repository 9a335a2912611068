' Adds the rules for waste forms and register entries (formulari) to the table hooks. infoTabella
' picks defaults, required fields and locks from the tipoRecord passed in the custom parameters.
' It clears register data when a record is copied. It copies the CER code and description from the
' last record inserted. salva collects field errors rather than throwing: the licence expiry,
' registration dates against the current day and the last printed entry, the form date, and unique
' form numbers. Entries that already carry a register number cannot be deleted and are locked when
' edited.
Imports ns
Imports ns.nsServer_Comm
Imports ns.nsDB
Imports nsServer
Imports nsServer.nsServerModAvvio
Imports nsServer.clsFunzioniCustom
Imports System.Data.SqlClient

Public Class clsFormulari
  Implements iOpCustomTabUno

  Public Sub elimina(ByVal par As clsEliminaPar, ByVal ris As clsEliminaRis, ByVal dati As ns.nsDB.clsDati) Implements iOpCustomTabUno.elimina
    ' A non-null register number means the entry has been printed, so deletion is refused through
    ' ris.lstErrori instead of an exception.
    If Not IsDBNull(dati.record("nRegistrazione")) Then
      ris.lstErrori.Add(dati.id, "Impossibile eliminare il record perché è già stato stampato sul registro di carico/scarico")
    End If


  End Sub

  Public Sub elimina2(ByVal par As clsEliminaPar, ByVal ris As clsEliminaRis, ByVal dati As ns.nsDB.clsDati) Implements iOpCustomTabUno.elimina2

  End Sub

  Public Sub eliminaAfter(ByVal par As clsEliminaPar, ByVal ris As clsEliminaRis, ByVal dati As ns.nsDB.clsDati) Implements iOpCustomTabUno.eliminaAfter

  End Sub

  Public Sub infoTabella(ByVal par As clsInfoTabellaPar, ByVal ris As clsInfoTabellaRis, ByVal dati As ns.nsDB.clsDati) Implements iOpCustomTabUno.infoTabella
    ' par is cast to clsCustomPar to read tipoRecord, which serves both as a default value and as
    ' the switch for required fields below.
    Dim tipoRecord = CType(par, clsCustomPar).lstPar("tipoRecord")
    ris.lstDefault.Add("tipoRecord", tipoRecord)
    ris.lstDefault.Add("dataRegistrazione", Now.Date)
    ' A copy (Edit, the hooks' name for duplica) made outside a save starts without a register
    ' number and with today's dates.
    If Not par.blnSalva AndAlso par.tipoOperazione = clsFunzioniCustom.enTipoOperazione.Edit Then
      dati.record("nRegistrazione") = DBNull.Value
      dati.record("dataRegistrazione") = Now.Date
      dati.record("dataFormulario") = Now.Date
      dati.record("stringaCarico") = ""
    End If
    'recupero ultimi dati inseriti
    Dim dRowLast = db.fnExeDR("Select top 1 * from formulari order by id desc")
    If Not IsNothing(dRowLast) Then
      ris.lstDefault.Add("cer", dRowLast("cer"))
      ris.lstDefault.Add("descrizioneCer", dRowLast("descrizioneCer"))
    End If
    ris.lstCampiObbligatori.Add("dataRegistrazione")
    ris.lstDefault.Add("scaricatoCompletamente", False)

    ' Types 0 and 1 require the same three fields, and type 0 also defaults its notes. Type 2 adds
    ' form dates, flags and form-specific required fields. Any other value requires only
    ' dataRegistrazione.
    Select Case tipoRecord
      Case 0
        ris.lstDefault.Add("annotazioni", "Riporto Giacenza")
        ris.lstCampiObbligatori.Add("statoFisico")
        ris.lstCampiObbligatori.Add("cer")
        ris.lstCampiObbligatori.Add("quantitaKg")
      Case 1
        ris.lstCampiObbligatori.Add("statoFisico")
        ris.lstCampiObbligatori.Add("cer")
        ris.lstCampiObbligatori.Add("quantitaKg")
      Case 2
        ris.lstDefault.Add("dataFormulario", Now.Date)
        ris.lstDefault.Add("traContoProprio", False)
        ris.lstDefault.Add("normativaADR", False)
        ris.lstDefault.Add("pesoDaVerificare", False)
        ris.lstCampiObbligatori.Add("statoFisico")
        ris.lstCampiObbligatori.Add("descrizioneCER")
        ris.lstCampiObbligatori.Add("CER")
        ris.lstCampiObbligatori.Add("dataFormulario")
        ris.lstCampiObbligatori.Add("nFormulario")
        ris.lstCampiObbligatori.Add("id_Aziende__Des")
        ris.lstCampiObbligatori.Add("quantitaKg")

    End Select

    ' A stored record read for editing (Add, the hooks' name for modifica) that already has a
    ' register number gets every column locked.
    If par.tipoOperazione = clsFunzioniCustom.enTipoOperazione.Add Then
      If Not IsDBNull(dati.record("nRegistrazione")) Then
        For Each col In dati.getColumnsInfo
          ris.blocchi.addBloccaCampo(col.Key, "è già stata fatta la stampa sul registro di carico/scarico")

        Next
      End If
    End If

  End Sub

  Public Sub salva(ByVal par As clsSalvaPar, ByVal ris As clsSalvaRis, ByVal dati As ns.nsDB.clsDati) Implements iOpCustomTabUno.salva
    ' The client code falls back to an empty string when config lacks it. Any non-empty errore
    ' from ndGetScadenza is reported against dataRegistrazione.
    Dim codice As String = If(config.ndContainsKey("codiceCliente"), config("codiceCliente"), "")
    Dim ris2 = ndGetScadenza(codice)
    If ris2.errore <> "" Then
      ris.lstCampiErrori.Add(dati.id, "dataRegistrazione", ris2.errore)
    End If


    ' The date checks run only when a registration date is present. A future date is rejected
    ' outright, so the check against printed entries runs only for today or earlier.
    If Not IsDBNull(dati.record("dataRegistrazione")) Then
      If CDate(dati.record("dataRegistrazione")) > Now.Date Then
        ris.lstCampiErrori.Add(dati.id, "dataRegistrazione", "data non valida")
      Else
        Dim annoRif As Integer = CDate(dati.record("dataRegistrazione")).Year
        Dim sql As New SqlCommand("Select Max(dataRegistrazione) from formulari where nRegistrazione is not null")
        ' The date is compared with the latest registration date among entries that already have a
        ' register number. For example, a latest printed date of the 10th rejects the 9th, while
        ' the 10th itself passes because the test is strict. With no printed entries the fallback
        ' year 2001 lets any date through.
        If CDate(dati.record("dataRegistrazione")) < nvl(db.fnExeScalar(sql), New Date(2001, 1, 1)) Then
          ris.lstCampiErrori.Add(dati.id, "dataRegistrazione", "data non valida perché minore di operazioni già stampate sul registro di carico/scarico")
        End If

      End If
    End If

    If Not IsDBNull(dati.record("dataRegistrazione")) AndAlso Not IsDBNull(dati.record("dataFormulario")) Then
      ' Equal dates are allowed, and only a form date strictly later than the registration date
      ' fails.
      If (CDate(dati.record("dataFormulario")) > CDate(dati.record("dataRegistrazione"))) Then
        ris.lstCampiErrori.Add(dati.id, "dataFormulario", "la data del formulario non può essere successiva a quella di registrazione")
      End If
    End If
    If dati.record("tipoRecord") = 2 Then
      ' Excluding the record's own id lets an existing form be saved again under its own number.
      ' Any other row with the same nFormulario makes n positive.
      Dim sql As New SqlCommand("Select count(*) from formulari where nFormulario=@nFormulario and id<>@id")
      sql.Parameters.Add("@nFormulario", SqlDbType.VarChar).Value = dati.record("nFormulario")
      sql.Parameters.AddWithValue("@id", dati.id)
      Dim n As Integer = db.fnExeScalar(sql)
      If n > 0 Then
        ris.lstCampiErrori.Add(dati.id, "nFormulario", "è già stato registrato un altro formulario con questo numero")
      End If
    End If


    ' A verified weight may be entered only when pesoDaVerificare is ticked. A null flag counts as
    ' unticked, so a null flag with a verified weight present is an error.
    If _object.nvl(dati.record("pesoDaVerificare"), False) = False AndAlso Not IsDBNull(dati.record("quantitaKgVerificato")) Then
      ris.lstCampiErrori.Add(dati.id, "quantitaKgVerificato", "Spuntare il campo 'peso da verificare' se si vuole inserire questo valore")
    End If

  End Sub

  Public Sub salva2(ByVal par As clsSalvaPar, ByVal ris As clsSalvaRis, ByVal dati As ns.nsDB.clsDati) Implements iOpCustomTabUno.salva2

  End Sub

  Public Sub salvaAfter(ByVal par As clsSalvaPar, ByVal ris As clsSalvaRis, ByVal dati As ns.nsDB.clsDati) Implements iOpCustomTabUno.salvaAfter

  End Sub
End Class
