Partial Class frmMScarico
    Inherits frmModelloMod

End Class
