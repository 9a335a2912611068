' Shows the aziende table in a grid sorted by ragioneSociale, opens frmMAziende for edits, and
' keeps a row-count label current.
Imports nsControls.clsGriglia
Imports nsControls

Public Class frmVAziende

    Private WithEvents dgv As clsGriglia

    Protected Overrides Sub fnInitialize()

        dgv = ui.BuildUp(Of ndGriglia)(dgvControl).p

        frmModType = GetType(frmMAziende)

        dgv.ndDataSource = New nsControls.clsDataSourceSQL(db, "select * from aziende", 1000)
        ndNomeTabella = "aziende"


        fnInitializeControls(dgv, pnl, mnu)

        dgv.fnInitialize(True)
        ' Ordering is set after initialization and before the refresh, so the first load arrives
        ' already sorted.
        dgv.setOrderBy(False, "ragioneSociale")
        dgv.fnRefresh()

    End Sub

    Protected Overrides Sub fnMnuEliminaClick()
        MyBase.fnMnuEliminaClick()
        ' Cleared only after the base deletion has run.
        l.aziende.fnClear()

    End Sub

    Private Sub dgv_evDataChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgv.evDataChanged
        lblNAziende.Text = dgv.fnCount.ToString

    End Sub


End Class
