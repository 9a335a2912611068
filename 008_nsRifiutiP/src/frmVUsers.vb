' User list form: a grid over _users, sorted by username, whose edit form is frmMUsers. Deleting a
' user also clears the shared l.utenti source.
Imports nsDB
Imports ns
Imports nsControls
Imports nsClient

Public Class frmVUsers

    Private WithEvents dgv As clsGriglia

    Protected Overrides Sub fnInitialize()

        dgv = ui.BuildUp(Of ndGriglia)(dgvControl).p

        frmModType = GetType(frmMUsers)

        Dim where As String = ""
        ' Users whose isPrg is False do not see the 'prg' account.
        If app.user.isPrg = False Then where = " where username<>'prg'"

        dgv.ndDataSource = New clsDataSourceSQL(db, "select * from _users" & where, -1)
        ndNomeTabella = "_users"

        ' The grid is bound to the base form before it is initialised, sorted and first refreshed.
        MyBase.fnInitializeControls(dgv, pnl, mnu)
        dgv.fnInitialize(True)
        dgv.setOrderBy(False, "username")
        dgv.fnRefresh()

    End Sub

    Protected Overrides Sub fnMnuEliminaClick()
        MyBase.fnMnuEliminaClick()
        l.utenti.fnClear()
    End Sub
End Class
