' Shows the formulari table as a list of giacenza, carico and scarico records, adding a readable
' description column computed from tipoRecord codes 0, 1 and 2. fnInitialize builds the grid, adds
' a button for printing the C/S register, and sorts records by registration date, newest first.
' New, modify and duplicate actions open frmMCarico or frmMScarico depending on tipoRecord. The
' code passes tipoRecord to those forms in a case-insensitive key dictionary so they know which
' kind of record they handle. Printing the formulario is allowed only for scarico rows.
Imports nsClient
Imports nsControls
Imports ns
Imports ns.ndGen

Public Class frmVCaricoScarico
    Inherits frmModelloVista

    Private WithEvents dgv As nsControls.clsGriglia
    Private WithEvents btnStampaRegCS As New ToolStripButton("Stampa registro C/S")
    Protected Overrides Sub fnInitialize()
        ' Borrows the image of the menu's existing "btnStampa" item so the new button looks like
        ' the standard print button.
        btnStampaRegCS.Image = mnu.Items("btnStampa").Image
        btnStampaRegCS.ImageScaling = ToolStripItemImageScaling.None
        mnu.Items.Add(btnStampaRegCS)
        dgv = ui.BuildUp(Of ndGriglia)(dgvControl).p
        frmModType = GetType(frmMCarico)
        ' The CASE turns codes 0, 1 and 2 into labels, and any other code shows 'Non supportato';
        ' all formulari columns follow through the asterisk.
        dgv.ndDataSource = New clsDataSourceSQL(db, "select case tipoRecord when 0 then 'Giacenza' when 1 then 'Carico' when 2 then 'Scarico' else 'Non supportato' end tipoRecordDesc,* from formulari", 1000)
        ndNomeTabella = "formulari"
        ' Controls are bound before the grid is initialised, and the ordering is set before the
        ' first refresh, so the first load is already sorted by dataRegistrazione descending.
        fnInitializeControls(dgv, pnl, mnu)
        dgv.fnInitialize(True)
        dgv.setOrderBy(False, "dataRegistrazione desc")
        dgv.fnRefresh()
    End Sub

    Protected Overrides Sub fnMnuNuovoClick()

        Dim frmSC As New frmScegliCaricoScarico
        frmSC.ShowDialog()
        ' The dictionary presets tipoRecord on the new record, and its comparer makes key lookups
        ' ignore case.
        Dim PKString As New Dictionary(Of String, Object)(New clsCaseInsensitiveEqualityComparer)
        Dim ddt As frmMDdt
        Dim frmVista As frmModelloVista
        Select Case frmSC.ndScelta
            Case frmScegliCaricoScarico.enScelta.annulla
                Exit Sub
            Case frmScegliCaricoScarico.enScelta.carico
                PKString.Add("tipoRecord", 1)
                app.frm.fnApriFormMod_Nuovo(ndNomeTabella, GetType(frmMCarico), PKString, dgv.ndDataSource, Me, False, Nothing)
            Case frmScegliCaricoScarico.enScelta.giacenza
                PKString.Add("tipoRecord", 0)
                app.frm.fnApriFormMod_Nuovo(ndNomeTabella, GetType(frmMCarico), PKString, dgv.ndDataSource, Me, False, Nothing)
            Case frmScegliCaricoScarico.enScelta.scarico
                ' When ndDdt is on, a scarico first asks whether it is material, which goes to the
                ' "ddt" table with no grid data source, or waste, which takes the normal scarico
                ' path.
                If app.ndDdt = True Then
                    Dim frmDDT As New frmScegliRifiutoMateriale
                    frmDDT.ShowDialog()
                    Select Case frmDDT.ndScelta
                        Case frmScegliRifiutoMateriale.enScelta.annulla : Exit Sub
                        Case frmScegliRifiutoMateriale.enScelta.materialeScarico
                            ddt = app.frm.fnApriFormMod_Nuovo("ddt", GetType(frmMDdt), PKString, Nothing, Me, True, Nothing)
                            ' Only a saved DDT opens the DDT view, and its grid is refreshed so
                            ' the new document appears there.
                            If ddt.ndSalvato = True Then
                                frmVista = app.frm.fnApriFormVista(frmAvvio, GetType(frmVDdt), Nothing, frmAvvio, False)
                                frmVista.dgv.fnRefresh()
                            End If
                        Case frmScegliRifiutoMateriale.enScelta.rifiuto
                            PKString.Add("tipoRecord", 2)
                            app.frm.fnApriFormMod_Nuovo(ndNomeTabella, GetType(frmMScarico), PKString, dgv.ndDataSource, Me, False, Nothing)
                        Case Else : Throw New Exception("Scelta non supportata")
                    End Select
                Else
                    PKString.Add("tipoRecord", 2)
                    app.frm.fnApriFormMod_Nuovo(ndNomeTabella, GetType(frmMScarico), PKString, dgv.ndDataSource, Me, False, Nothing)
                End If
            Case Else
                Throw New Exception("Scelta non supportata")
        End Select

    End Sub

    Protected Overrides Sub fnApriFormMod_Modifica(ByVal id As Long, ByVal rowIndex As Integer)
        ' The record type comes from the grid's selected row, not from the rowIndex argument.
        Dim tipoRecord As Int16 = dgv.getValue(dgv.getSelectedRowIndex(), "tipoRecord")
        Dim PKString As New Dictionary(Of String, Object)(New clsCaseInsensitiveEqualityComparer)
        PKString.Add("tipoRecord", tipoRecord)
        ' Giacenza and carico share frmMCarico, scarico uses frmMScarico, and any other code
        ' raises an exception.
        Select Case tipoRecord
            Case 0 ' Giacenza
                app.frm.fnApriFormMod_Modifica(ndNomeTabella, id, GetType(frmMCarico), False, PKString, dgv.ndDataSource, Me, False, Nothing)
            Case 1 ' Carico
                app.frm.fnApriFormMod_Modifica(ndNomeTabella, id, GetType(frmMCarico), False, PKString, dgv.ndDataSource, Me, False, Nothing)
            Case 2 ' Scarico
                app.frm.fnApriFormMod_Modifica(ndNomeTabella, id, GetType(frmMScarico), False, PKString, dgv.ndDataSource, Me, False, Nothing)
            Case Else
                Throw New Exception("Tipo record non supportato")
        End Select
    End Sub

    Protected Overrides Sub fnMnuStampaClick()
        Dim Dr As DataRow
        Dim RowID As Long = dgv.getSelectedId

        ' Ids of zero or below mean there is no usable selection, so the method returns with no
        ' message.
        If RowID <= 0 Then Exit Sub
        ' The row is read again from the database, so a record that no longer exists gives the
        ' "not found" message instead of printing.
        Dr = db.fnExeDR("Select * from formulari where id=" & RowID)

        If IsNothing(Dr) Then
            MsgBox("Operazione non trovata.", MsgBoxStyle.Critical, "Attenzione")
            Exit Sub
        End If

        If Dr("tipoRecord") <> 2 Then
            MsgBox("E' possibile stampare il formulario solo per le operazioni di scarico.", MsgBoxStyle.Information, "Attenzione")
            Exit Sub
        End If
        ' The print object gets the record id and is printed through the "formulario.doc"
        ' template.
        Dim stp As New clsStampaFormulario(RowID)
        app.doc.fnPrintProtectWordDoc(Me, "formulario.doc", stp)
    End Sub

    Protected Overrides Sub fnMnuDuplicaClick()
        If dgv.getSelectedId <= 0 Then Exit Sub
        ' Only scarico rows (tipoRecord 2) can be duplicated, and they always reopen in
        ' frmMScarico with tipoRecord preset.
        If dgv.getValue(dgv.getSelectedRowIndex(), "tipoRecord") = 2 Then
            Dim tipoRecord As Int16 = dgv.getValue(dgv.getSelectedRowIndex(), "tipoRecord")
            Dim PKString As New Dictionary(Of String, Object)(New clsCaseInsensitiveEqualityComparer)
            PKString.Add("tipoRecord", tipoRecord)
            app.frm.fnApriFormMod_Duplica(ndNomeTabella, dgv.getSelectedId, GetType(frmMScarico), PKString, dgv.ndDataSource, Me, False, Nothing)
        Else
            MsgBox("E' possibile duplicare solo righe di scarico.")
        End If
    End Sub


    Private Sub dgv_evDataChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgv.evDataChanged
        ' Keeps the operation counter equal to the grid's row count after every data change.
        lblNOperazioni.Text = dgv.fnCount.ToString
    End Sub

    Private Sub btnStampaRegCS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStampaRegCS.Click
        Dim frm As New frmStampaRegCS
        frm.ShowDialog()
        ' The register is updated once the dialog closes, whatever the dialog returned.
        aggiornaRegistroCS(frmAvvio)
    End Sub
End Class
