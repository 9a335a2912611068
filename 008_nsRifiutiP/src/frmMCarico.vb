''' <summary>
''' Fills the statoFisico and classePericolosita lists when the form initializes, and copies cer and
''' descrizioneCer from a record picked in a search view.
''' </summary>
Public Class frmMCarico
    Protected Overrides Sub fnInitialize()
        MyBase.fnInitialize()

        Me.statoFisico.setList(ls.statoFisico, True, "value", Nothing, Nothing, "id", False, False)
        Me.classePericolosita.setList(ls.classePericolosita, True, "value", Nothing, Nothing, "id", False, False)

    End Sub

    Private Sub cer_evIcoSfogliaClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cer.evIcoSfogliaClick
        Dim id As Long = app.frm.fnApriFormVista_Ricerca(GetType(frmVCER), Nothing, Me)

        ' An id of zero or less means nothing was picked, so both fields keep their current
        ' values.
        If id > 0 Then
            Dim drw As DataRow() = l.cer.fnFind("id", id.ToString, Nothing)
            Me.cer.setDataValue(drw(0).Item("cer"))
            Me.descrizioneCer.setDataValue(drw(0).Item("descrizioneCer"))
        End If
    End Sub

End Class
