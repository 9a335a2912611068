Imports ns
Imports ns.ndGen
Imports ns.nsDB
Imports ns.nsCore

Imports nsClient.modAvvio
Public Class frmVAziende_Sedi

#Region "Codice Generato"
    'Le variabili di questa fascia sono valide per tutto il form. Non cancellare
    Private WithEvents dgv As nsControls.clsGriglia
#End Region

    Private idAziende As Long
    Protected Overrides Sub fnInitialize()

        If Not IsNothing(s.parametro) Then
            ' CLng throws if the parameter is not numeric.
            idAziende = CLng(s.parametro)
        End If

#Region "Codice Generato"
        'Questo codice viene chiamato all'inizializzazione del form. Non cancellarlo. Modifica solo le Select del metodo ndDataSource
        dgv = ui.BuildUp(Of nsControls.ndGriglia)(dgvControl).p

        frmModType = GetType(frmMAziende)
        dgv.ndDataSource = New nsControls.clsDataSourceSQL(db, _
                                    "select * from aziende_sedi", 1000)

        ndNomeTabella = "aziende_sedi"
        fnInitializeControls(dgv, pnl, mnu)
        dgv.fnInitialize(True)
        dgv.setOrderBy(False, "nRiga")
#End Region

        dgv.fnRefresh()

    End Sub

 

    Protected Overrides Sub fnMnuNuovoClick()

        ' With no company id, "new" does nothing, as there is no company to attach a site to.
        If idAziende <= 0 Then
            Return
        End If

        ' The "sedi" key, matched case-insensitively, opens the company form on its sites section.
        Dim d As New Generic.Dictionary(Of String, Object)(New ndGen.clsCaseInsensitiveEqualityComparer) From {{"sedi", Nothing}}
        app.frm.fnApriFormMod_Modifica("aziende", idAziende, GetType(frmMAziende), False, d, Me, True, Nothing)


        ' Reload so the list shows sites added in that form.
        dgv.fnRefresh()


    End Sub
End Class
