Imports ns
Imports nsClient
Imports nsControls

Public Class frmVDdt

    '==== parametri del programma =====
    Private WithEvents dgv As clsGriglia
    Protected Overrides Sub fnInitialize()
        dgv = _Modulo.ui.BuildUp(Of ndGriglia)(dgvControl).p

        frmModType = GetType(frmMDdt)

        'query alla quale è legata la griglia
        dgv.ndDataSource = New clsDataSourceSQL(nsClient.modAvvio.db, "select * from ddt", 1000)

        'nome tabella
        ndNomeTabella = "ddt"
        'inizializza controlli
        fnInitializeControls(dgv, pnl, mnu)

        'inizializza la griglia e la imposta per il modello "lista"  (di default)
        dgv.fnInitialize()

        'ordinamento di default
        dgv.setOrderBy(False, "protocollo desc")

        ' Loads only after the data source, grid setup and sort order are set, so the first fetch
        ' already comes newest protocol first.
        dgv.fnRefresh()

    End Sub

    Protected Overrides Sub fnMnuNuovoClick()
        MyBase.fnMnuNuovoClick()
    End Sub

    Protected Overrides Sub fnApriFormMod_Modifica(ByVal id As Long, ByVal rowIndex As Integer)
        MyBase.fnApriFormMod_Modifica(id, rowIndex)
    End Sub

    Protected Overrides Sub fnMnuStampaClick()

        Dim id As Long = dgv.getSelectedId
        If id <= 0 Then
            app.msgBox("Selezionare un DDT", enMsgType.Warning)
            Exit Sub
        End If

        Dim oStampa As New clsStampaDdt(id)
        app.doc.fnPrintProtectWordDoc(Me, "ddt.doc", oStampa)

    End Sub

    Protected Overrides Sub fnMnuDuplicaClick()
        ' An id of zero or less means no row is selected; duplicating then does nothing, and
        ' unlike printing it shows no warning.
        If dgv.getSelectedId <= 0 Then Return

        app.frm.fnApriFormMod_Duplica(ndNomeTabella, dgv.getSelectedId, GetType(frmMDdt), lstPar, dgv.ndDataSource, Me)
        'non faccio nulla perchè la griglia si aggiorna con il datasource
    End Sub

    Private Sub dgv_evDataChanged(sender As Object, e As EventArgs) Handles dgv.evDataChanged
        ' Recounted on each data change, so the label follows every refresh.
        lblNOperazioni.Text = dgv.fnCount.ToString
    End Sub

End Class
