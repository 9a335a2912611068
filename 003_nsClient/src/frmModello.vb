Public Class frmModello

    Private tastoPremuto As Keys

    Private Sub frmModello_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        'Salvo il tasto premuto
        tastoPremuto = e.KeyCode
    End Sub

    Private Sub frmModello_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        'Se l'utente ha premuto il tasto Decimal visualizzo la virgola
        If tastoPremuto = Keys.Decimal Then
            ' KeyPress carries no key code, so the key saved in KeyDown decides the swap. This
            ' relies on KeyPreview being on.
            e.KeyChar = ","
        End If

    End Sub
End Class
