''' <summary>
''' Lists the _users rows in a grid sorted on userName. Setup order: wrap dgvControl, set frmMUsers
''' as edit form, source and table, initialize controls and grid, then refresh.
''' </summary>
Public Class frmVUsers
    Inherits nsClient.frmModelloVista

    Public Shadows WithEvents dgv As nsControls.clsGriglia

    Protected Overrides Sub fnInitialize()

        Me.dgv = ns._Modulo.ui.BuildUp(Of nsControls.ndGriglia)(Me.dgvControl).p

        frmModType = GetType(frmMUsers)

        Me.dgv.ndDataSource = New nsControls.clsDataSourceSQL(modAvvio.db, "select * from _users", -1)

        ' tabella principale
        Me.ndNomeTabella = "_users"

        fnInitializeControls(Me.dgv, Me.pnl, Me.mnu)

        Me.dgv.fnInitialize(True)
        dgv.setOrderBy(False, "userName")
        Me.dgv.fnRefresh()

    End Sub
End Class
