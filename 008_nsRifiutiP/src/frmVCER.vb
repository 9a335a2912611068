Imports ns

Public Class frmVCER

  'Riferimento al nostro oggetto che gestisce la griglia
  Private WithEvents dgv As nsControls.clsGriglia

  ''' <summary>
  ''' Wires the waste-code grid to its table; frmModType stays Nothing, so this view opens no edit
  ''' form.
  ''' </summary>
  Protected Overrides Sub fnInitialize()
    ' dgv holds the grid logic built around the designer control dgvControl; the later calls all
    ' go through dgv.
    dgv = ui.BuildUp(Of nsControls.ndGriglia)(dgvControl).p

    ' Setto il tipo di Form di modifica da utilizzare
    frmModType = Nothing
    Dim ds As New nsControls.clsDataSourceDT
    ds.fnAssocia(l.cer.ndDt)
    dgv.ndDataSource = ds

    ' Setta la tabella Principale della vista e inizializza i controlli
    ndNomeTabella = "cer"
    MyBase.fnInitializeControls(dgv, pnl, mnu)

    'Assegno le colonne visibili da visualizzare, impostate come visibili=si  
    'nella struttura del database
    dgv.fnInitialize(True)

    'Setta l'ordine della Griglia
    dgv.setOrderBy(False, "cer")

    'Refresh
    'Attenzione: Chiamo maualmente il Refresh perchè altrimenti le colonne aggiunte con fnInitialize
    'Non sono definite nella Tabella e quindi il Caricamento Iniziale dei dati non porta nulla
    dgv.fnRefresh()
  End Sub

End Class
