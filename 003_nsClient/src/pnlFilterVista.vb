''' <summary>
''' Only calls the inherited painting; no custom drawing is added.
''' </summary>
Public Class pnlFilterVista

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)


    End Sub

End Class
