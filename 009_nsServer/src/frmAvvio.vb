''' <summary>
''' Window that start shows modally when not running as a service.
''' </summary>
Public Class frmAvvio


    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

End Class
