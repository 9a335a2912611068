' Fills the address fields from a chosen comuni row and keeps lblGiacenza showing the stock left
' after this record. The traCAP browse icon opens the frmVComuni search, and the returned id
' selects a row whose columns are copied into the six text boxes. A change to either quantity
' control reruns stampaGiacenza.
Imports System.Data

Partial Public Class frmMScarico
    Inherits frmModelloMod

    Private Sub traCAP_evIcoSfogliaClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles traCAP.evIcoSfogliaClick
        Dim id As Long = app.frm.fnApriFormVista_Ricerca(GetType(frmVComuni), Nothing, Me)
        If id > 0 Then
            ' riga(0) is read without a length check, so any positive id from the search must
            ' exist in l.comuni.
            Dim riga() As DataRow = l.comuni.fnFind("id", id.ToString, Nothing)
            traCAP.Text = riga(0).Item("CAP")
            traComune.Text = riga(0).Item("comune")
            traProvincia.Text = riga(0).Item("provincia")
            traIstatComune.Text = riga(0).Item("istatComune")
            traIstatProvincia.Text = riga(0).Item("istatProvincia")
            traIndirizzo.Text = riga(0).Item("frazione")
        End If
    End Sub
    Private Sub stampaGiacenza()
        ' The record's quantity is subtracted from totSenzaQuestoRecord only while nRegistrazione
        ' is DBNull.
        Dim giacenza As Decimal = totSenzaQuestoRecord

        If IsDBNull(nRegistrazione.ndDataValue) Then
            ' quantitaKg is used only when quantitaKgVerificato has no error and is DBNull.
            If Not quantitaKgVerificato.getErr.tipo = nsControls.enTipoErrore.ERR_ERRORE Then
                If Not IsDBNull(quantitaKgVerificato.ndDataValue) Then
                    giacenza -= quantitaKgVerificato.ndDataValue
                ElseIf Not quantitaKg.getErr.tipo = nsControls.enTipoErrore.ERR_ERRORE Then
                    If Not IsDBNull(quantitaKg.ndDataValue) Then giacenza -= quantitaKg.ndDataValue
                End If
            End If
        End If
        ' For example, a base of 1000 less a verified 250 shows "750 Kg".
        lblGiacenza.Text = giacenza.ToString("#,0.####") & " Kg"
    End Sub
    Private Sub quantitaKg_evDataValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles quantitaKg.evDataValueChanged
        stampaGiacenza()
    End Sub

    Private Sub quantitaKgVerificato_evDataValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles quantitaKgVerificato.evDataValueChanged
        stampaGiacenza()
    End Sub
End Class
