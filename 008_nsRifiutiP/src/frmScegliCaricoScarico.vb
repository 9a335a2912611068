''' <summary>
''' Three buttons each store their option in ndScelta and close the form, and the caller reads
''' ndScelta once the form has closed. If the form is closed any other way, ndScelta keeps its
''' starting value of annulla.
''' </summary>
Public Class frmScegliCaricoScarico
    Public Enum enScelta
        annulla
        giacenza
        carico
        scarico
    End Enum
    Public ndScelta As enScelta = enScelta.annulla
    Private Sub btnGiacenza_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGiacenza.Click
        ndScelta = enScelta.giacenza
        Me.Close()
    End Sub

    Private Sub btnCarico_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCarico.Click
        ndScelta = enScelta.carico
        Me.Close()
    End Sub

    Private Sub btnScarico_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnScarico.Click
        ndScelta = enScelta.scarico
        Me.Close()
    End Sub
End Class
