''' <summary>
''' Each of the two buttons stores its option in ndScelta and closes the form, which the caller
''' reads afterwards. If the form is closed any other way, ndScelta stays annulla.
''' </summary>
Public Class frmScegliRifiutoMateriale
    Public Enum enScelta
        annulla
        rifiuto
        materialeScarico
    End Enum
    Public ndScelta As enScelta = enScelta.annulla

    Private Sub btnRifiuto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRifiuto.Click
        ndScelta = enScelta.rifiuto
        Me.Close()
    End Sub

    Private Sub btnMaterialeScarico_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMaterialeScarico.Click
        ndScelta = enScelta.materialeScarico
        Me.Close()
    End Sub
End Class
