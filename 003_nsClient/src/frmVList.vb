''' <summary>
''' The Prg menu's Liste: the rows of _list, the lists the forms read, on the users' list layout; a row is edited in frmMList.
''' </summary>
Public Class frmVList
    Inherits frmVUsers

    Protected Overrides Sub fnInitialize()
        Me.dgv = ns._Modulo.ui.BuildUp(Of nsControls.ndGriglia)(Me.dgvControl).p
        Me.dgv.ndDataSource = New nsControls.clsDataSourceSQL(modAvvio.db, "select * from _list", -1)
        Me.ndNomeTabella = "_list"
        Me.Text = "Liste"
        frmModType = GetType(frmMList)

        fnInitializeControls(Me.dgv, Me.pnl, Me.mnu)

        Me.dgv.fnInitialize(True)
        dgv.setOrderBy(False, "nameList, code")
        Me.dgv.fnRefresh()
    End Sub
End Class
