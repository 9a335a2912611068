Imports ns
Imports ns_Docs.nsGlobal.nsServer
Imports ns.nsDB
Imports ns.nsDB.clsDati
Imports ns.nsDB.enums
Imports nsControls
Imports nsServer.clsFunzioniCustom
Imports ns.ndEnum

Public Class frmMChangePassword

    ''' <summary>
    ''' Holds the single in-memory record in a table named "changePassword". Every bound control
    ''' reads and writes its values through this object.
    ''' </summary>
    Private dati As clsDati
    ''' <summary>
    ''' Metadata built with no source. Its edit locks and required-field set drive bloccaUno and
    ''' obbligatoriUno for each control.
    ''' </summary>
    Private datiInfo As clsInfoTabellaRis = New clsInfoTabellaRis(Nothing)
    ''' <summary>
    ''' Read by the caller after the form closes. It becomes True only when a save stores a hash
    ''' that differs from the old one, while cancel and a same-password save leave it False.
    ''' </summary>
    Public ndPasswordChanged As Boolean = False

    Public Sub New(ByVal idUsers As Long)

        ' Chiamata necessaria alla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        dati = New clsDati("changePassword", Nothing)
        ' The column names are the field names the controls bind to. The three password columns
        ' start empty.
        Dim dtAcc As DataTable = New DataTable("changePassword")
        With dtAcc
            .Columns.Add("created", GetType(Boolean), "")
            .Columns.Add("id", GetType(Long), "")
            .Columns.Add("id_Users", GetType(Long), "")
            .Columns.Add("oldPassword", GetType(String), "")
            .Columns.Add("newPassword1", GetType(String), "")
            .Columns.Add("newPassword2", GetType(String), "")
        End With
        ' The values follow the column order above, so the record starts as not created, with id
        ' 1, the given user id and three empty passwords.
        dati.lstRecord.Add(dtAcc.Rows.Add(False, 1, idUsers, "", "", ""))
    End Sub

    Private Sub frmAccertamentiPrecedenti_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        fnLoad()
    End Sub

    Private Sub fnLoad()
        ' Every control receives the data and metadata before fnAssocia binds it to its field.
        fnInitialize()
        fnAssocia()
    End Sub

    Public Sub fnInitialize()
        For Each ctl As Object In Me.Controls
            If TypeOf ctl Is iCtlAssociato Then
                DirectCast(ctl, iCtlAssociato).fnInitialize(dati, datiInfo)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Automatic updating is switched off while each control is bound, initialised and styled, then
    ''' switched back on. Multi-field controls are all bound in one pass before any sets its initial
    ''' values in the second pass.
    ''' </summary>
    Protected Overridable Sub fnAssocia()

        Dim idNew As Long = dati.id
        Dim tabNew As String = dati.nomeTabella

        For Each ctl As Object In Me.Controls
            If TypeOf ctl Is iCtlAssociatoSingoloCampo Then
                Dim ctlAssSC As iCtlAssociatoSingoloCampo = DirectCast(ctl, iCtlAssociatoSingoloCampo)
                ctlAssSC.ndAggAutomatico = False
                ctlAssSC.fnAssocia(dati, dati.nomeTabella, 0, -1L)
                ctlAssSC.setValoriIniziali()
                bloccaUno(ctlAssSC, tabNew, idNew)
                obbligatoriUno(ctlAssSC, tabNew, idNew)
                ctlAssSC.fnAggiornaAspetto(enAggiornaAspetto.tutto)
                ctlAssSC.ndAggAutomatico = True
                ctlAssSC.ndVisualizzaMessaggio = AddressOf visualizzaMessaggio
            End If
        Next

        For Each c As Object In Me.Controls
            If TypeOf c Is iCtlAssociatoMolti Then
                Dim ctlAssM As iCtlAssociatoMolti = DirectCast(c, iCtlAssociatoMolti)
                ctlAssM.ndAggAutomatico = False
                ctlAssM.fnAssocia(dati, datiInfo)
            End If
        Next

        For Each c As Object In Me.Controls
            If TypeOf c Is iCtlAssociatoMolti Then
                Dim ctlAssM As iCtlAssociatoMolti = DirectCast(c, iCtlAssociatoMolti)
                ctlAssM.setValoriIniziali()
                ctlAssM.fnAggiornaAspetto(enAggiornaAspetto.tutto)
                ctlAssM.ndAggAutomatico = True
                ctlAssM.ndVisualizzaMessaggio = AddressOf visualizzaMessaggio
            End If
        Next

        Me.Invalidate(True)
    End Sub

    ''' <summary>
    ''' This is the callback handed to every bound control, so its messages appear in the status
    ''' label.
    ''' </summary>
    Private Sub visualizzaMessaggio(ByVal testo As String)
        statusLabel.Text = testo
    End Sub

    ''' <summary>
    ''' Clears any supervisor lock, then makes the control read-only with the metadata's reason when
    ''' the field is not editable. tabUno is not used.
    ''' </summary>
    Private Sub bloccaUno(ByVal ctlAss As iCtlAssociatoSingoloCampo, ByVal tabUno As String, ByVal idUno As Long)
        ctlAss.fnRimuoviBlocco(enTipoBlocco.supervisore)

        Dim motivo As String = ""
        If datiInfo.blocchi.isEditable(ctlAss.ndNomeCampo, idUno, dati, motivo) = False Then
            ctlAss.fnAggiungiBlocco(enTipoBlocco.sola_lettura, motivo)
        End If
    End Sub

    ''' <summary>
    ''' When the metadata lists no required fields, the control's flag is left as it was. Otherwise
    ''' a field is required only if it is listed.
    ''' </summary>
    Private Sub obbligatoriUno(ByVal ctlAss As iCtlAssociatoSingoloCampo, ByVal tabUno As String, ByVal idUno As Long)
        Dim lst As HashSet(Of String) = datiInfo.lstCampiObbligatori
        If lst.Count > 0 Then
            If lst.Contains(ctlAss.ndNomeCampo) Then
                ctlAss.ndObbligatorio = True
            Else
                ctlAss.ndObbligatorio = False
            End If
        End If
    End Sub

    Private Sub bttAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttAnnulla.Click
        ndPasswordChanged = False
        Me.Close()
    End Sub

    Private Sub bttSalva_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttSalva.Click
        ' The two new entries are compared first. On a mismatch both fields are flagged and the
        ' database is neither read nor written.
        If _object.ndIsEqual(newPassword1.ndDataValue, newPassword2.ndDataValue, False) = False Then
            newPassword1.setErr(New nsControls.clsErrore(nsControls.enTipoErrore.errore, "Le due password inserite sono differenti."))
            newPassword2.setErr(New nsControls.clsErrore(nsControls.enTipoErrore.errore, "Le due password inserite sono differenti."))
            app.msgBox("Le due password inserite sono differenti.", enMsgType.errore, enMsgButton.Ok)

        Else
            ' The typed old password is turned into UTF-8 bytes and hashed with SHA-1. That hash
            ' is compared with the stored value for this record's user.
            Dim pwdNuo As Byte() = _byteArray.ndHashSHA1(_string.ndToByteArray(oldPassword.ndDataValue, enTextEncoding.UTF8))
            Dim pwdVec As Object = db.fnExeScalar("select [password] from _users where id=" & dati.record("id_users"))
            If _object.ndIsEqual(pwdNuo, pwdVec, False) = False Then
                oldPassword.setErr(New nsControls.clsErrore(nsControls.enTipoErrore.errore, "La vecchia password non è corretta."))
                app.msgBox("La vecchia password non è corretta.", enMsgType.errore, enMsgButton.Ok)
            Else
                Dim pwd As Byte() = _byteArray.ndHashSHA1(_string.ndToByteArray(newPassword1.ndDataValue, enTextEncoding.UTF8))

                Dim sqlQry As String = "Update _users set [password]=@pwd "
                ' The row is updated even when the new hash equals the old one. For example, old
                ' "abc" with new "abc" twice gives equal hashes, so the flag stays False and the
                ' validity start date is kept.
                If _byteArray.ndIsEqual(pwd, pwdNuo) = False Then 'imposto la data inizio validità solo se è stata cambiata la pwd
                    ndPasswordChanged = True
                    ' The date column is set only if the _users table has it, so a table without
                    ' that column still accepts the update.
                    If _IEnumerable.ndContains(db.tab("_users").lstNomiCampi, "dataInizioPwd", True) Then
                        sqlQry &= ",dataInizioPwd=getdate() "
                    End If
                Else
                    ndPasswordChanged = False
                End If
                sqlQry &= " where id=@id"

                ' Parameters carry the hash as binary and the user id as bigint, matched by name
                ' to the placeholders built above.
                Dim sqlCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sqlQry)
                sqlCmd.Parameters.Add("@pwd", SqlDbType.Binary).Value = pwd
                sqlCmd.Parameters.Add("@id", SqlDbType.BigInt).Value = dati.record("id_users")
                db.fnExeNonQuery(sqlCmd)
                RO.fnAggiornaListaUtenti()
                app.msgBox("Password cambiata con successo", enMsgType.informazione, enMsgButton.Ok)
                Me.Close()
            End If
        End If

    End Sub
End Class
