' Shows the comuni data table's rows in a grid, wiring the grid, its data source and the base
' form's controls during initialization.
Imports nsClient
Imports nsControls
Imports nsRifiutiC
Imports System.Windows.Forms
Imports nsFp
Imports nsSvr
Imports Microsoft.Practices.Unity
Imports nsCore
Imports nsBaseLibraryClient
Imports ndBaseLibraryClient
Imports ns


Public Class frmVComuni
    Inherits frmModelloVista

    Private WithEvents dgv As clsGriglia


    Protected Overrides Sub fnInitialize()
        dgv = ui.BuildUp(Of ndGriglia)(dgvControl).p
        frmModType = Nothing
        Dim dso As New clsDataSourceDT
        dso.fnAssocia(l.comuni.ndDt)
        dgv.ndDataSource = dso
        ndNomeTabella = "comuni"
        MyBase.fnInitializeControls(dgv, pnl, mnu)
        dgv.fnInitialize(True)


        ' The sort on the comune column is set before fnRefresh loads the grid.
        dgv.setOrderBy(False, "comune")

        dgv.fnRefresh()
    End Sub


End Class
