Friend Class frmDettagli

    Public Property ndDetails() As String
        Get
            Return txtDettagli.Text
        End Get
        Set(ByVal value As String)
            txtDettagli.Text = value
        End Set
    End Property

    Private Sub btnCopiaInAppunti_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopiaInAppunti.Click
        ' Clipboard.SetText rejects an empty string and needs an STA thread, so empty
        ' details are not copied.
        If Not String.IsNullOrEmpty(Me.txtDettagli.Text) Then System.Windows.Forms.Clipboard.SetText(Me.txtDettagli.Text)
    End Sub

    Private Sub btnChiudi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChiudi.Click
        Me.Close()
    End Sub
End Class
