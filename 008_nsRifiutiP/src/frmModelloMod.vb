' Hides the toolbar's bttNuovo button before the base load runs.
Partial Public Class frmModelloMod

    Protected Overrides Sub fnLoad()
        tlsMenu.Items("bttNuovo").Visible = False
        MyBase.fnLoad()
    End Sub

End Class
