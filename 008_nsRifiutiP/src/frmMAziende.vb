' Form for companies and their sites grid. On initialization it adds the site columns, and after
' saving it clears l.aziende. When a cell's browse icon is clicked, it takes a municipality picked
' in a search view and copies its location fields into a site row. That row is either the clicked
' one or a newly created one, and the grid is resynced afterward.
Imports nsControls
Imports nsCore
Imports nsClient
Imports nsClient.frmModelloMod

Public Class frmMAziende

    Protected Overrides Sub fnInitialize()
        MyBase.fnInitialize()

        aziende_sedi.fnAddColumn("sedeLegale", "Sede legale")
        aziende_sedi.fnAddColumn("cap", True, True, "CAP")
        aziende_sedi.fnAddColumn("comune", "Comune")
        aziende_sedi.fnAddColumn("provincia", "Provincia")
        aziende_sedi.fnAddColumn("indirizzo", "Indirizzo")
        aziende_sedi.fnAddColumn("nCivico", "Numero Civico")
        aziende_sedi.fnAddColumn("istatComune", "Istat Comune")
        aziende_sedi.fnAddColumn("istatProvincia", "Istat Provincia")

        ' Focuses the sites grid only when a parameter list exists and has the "sedi" key.
        If Not IsNothing(s.lstPar) AndAlso s.lstPar.ContainsKey("sedi") Then aziende_sedi.Focus()

    End Sub

    Public Overrides Function fnSalva() As nsClient.frmModelloMod.clsSalvaRis
        Dim salvaRis As clsSalvaRis = MyBase.fnSalva
        ' Runs whatever the base save returned, so the result is only passed through.
        l.aziende.fnClear()
        Return salvaRis

    End Function

    Private Sub aziende_sedi_evCellIcoSfogliaClick(e As clsCellIcoSfogliaClickEventArgs) Handles aziende_sedi.evCellIcoSfogliaClick
        ' A value of zero or less means nothing was chosen, and only the resync below runs.
        Dim idComune As Long = modAvvio.app.frm.fnApriFormVista_Ricerca(GetType(frmVComuni))
        If idComune > 0 Then
            Dim drComune As DataRow() = l.comuni.fnFind("id", idComune.ToString)
            ' With 3 filtered records, row indexes 0 to 2 update the existing row, while index 3
            ' creates a new row.
            If e.rowIndex < Me.aziende_sedi.ndDati.lstRecordF(False).Count Then
                Me.aziende_sedi.ndDati.lstRecordF(False)(e.rowIndex).item("CAP") = drComune(0).item("CAP")
                Me.aziende_sedi.ndDati.lstRecordF(False)(e.rowIndex).item("comune") = drComune(0).item("comune")
                Me.aziende_sedi.ndDati.lstRecordF(False)(e.rowIndex).item("provincia") = drComune(0).item("provincia")
                Me.aziende_sedi.ndDati.lstRecordF(False)(e.rowIndex).item("istatComune") = drComune(0).item("istatComune")
                Me.aziende_sedi.ndDati.lstRecordF(False)(e.rowIndex).item("istatProvincia") = drComune(0).item("istatProvincia")
                ' The address is seeded from the municipality's frazione value.
                Me.aziende_sedi.ndDati.lstRecordF(False)(e.rowIndex).item("indirizzo") = drComune(0).item("frazione")
            Else
                ' The new row starts from the defaults in s.datiInfo.lstDefault before the
                ' municipality fields overwrite its location values.
                Dim dr As DataRow = Me.aziende_sedi.ndDati.newRow(s.datiInfo.lstDefault)
                dr.item("CAP") = drComune(0).item("CAP")
                dr.item("comune") = drComune(0).item("comune")
                dr.item("provincia") = drComune(0).item("provincia")
                dr.item("istatComune") = drComune(0).item("istatComune")
                dr.item("istatProvincia") = drComune(0).item("istatProvincia")
                dr.item("indirizzo") = drComune(0).item("frazione")
            End If
        End If
        ' Runs even when no municipality was selected.
        Me.aziende_sedi.fnResync()

    End Sub

End Class
