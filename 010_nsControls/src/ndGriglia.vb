''' <summary>
''' Griglia dei form lista: un DataGridView in sola lettura; la logica (sorgente dati, ordinamento,
''' selezione) sta in p (clsGriglia).
''' </summary>
Public Class ndGriglia
    Inherits DataGridView

    Private _p As clsGriglia

    Public Sub New()
        MyBase.New()
        _p = New clsGriglia(Me)
    End Sub

    <System.ComponentModel.Browsable(False)>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property p As clsGriglia
        Get
            Return _p
        End Get
    End Property
End Class

''' <summary>Logica della griglia lista: lega la griglia a una iDataSource.</summary>
Public Class clsGriglia

    Public Class clsDoubleClickRecordEventArgs
        Inherits EventArgs
        Public id As Long
        Public rowIndex As Integer
        Public Sub New(ByVal id As Long, ByVal rowIndex As Integer)
            Me.id = id
            Me.rowIndex = rowIndex
        End Sub
    End Class

    Private WithEvents dgv As DataGridView
    Private WithEvents _ds As iDataSource

    ''' <summary>Dati cambiati (dopo fnRefresh o una sincronizzazione).</summary>
    Public Event evDataChanged(ByVal sender As Object, ByVal e As EventArgs)
    ''' <summary>Doppio click su un record.</summary>
    Public Event evDoubleClickRecord(ByVal sender As Object, ByVal e As clsDoubleClickRecordEventArgs)

    Public Sub New(ByVal dgv As DataGridView)
        Me.dgv = dgv
    End Sub

    Public ReadOnly Property ndGriglia As DataGridView
        Get
            Return dgv
        End Get
    End Property

    Public Property ndDataSource As iDataSource
        Get
            Return _ds
        End Get
        Set(ByVal value As iDataSource)
            _ds = value
        End Set
    End Property

    ''' <summary>
    ''' Imposta la griglia per il modello "lista" (con blnLista sola lettura, selezione di una riga intera); le
    ''' colonne sono quelle della sorgente dati (id, chiavi esterne id_... e binari nascosti al caricamento).
    ''' </summary>
    Public Sub fnInitialize(Optional ByVal blnLista As Boolean = True)
        dgv.AutoGenerateColumns = True
        dgv.ReadOnly = blnLista
        dgv.AllowUserToAddRows = False
        dgv.AllowUserToDeleteRows = False
        dgv.MultiSelect = False
        dgv.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        dgv.RowHeadersVisible = False
        dgv.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
    End Sub

    ''' <summary>Ordinamento, es. setOrderBy(False, "protocollo desc"); blnRefresh ricarica subito.</summary>
    Public Sub setOrderBy(ByVal blnRefresh As Boolean, ByVal ParamArray colonne() As String)
        _ds.setOrderBy(String.Join(",", colonne))
        If blnRefresh Then fnRefresh()
    End Sub

    ''' <summary>Ricarica i dati dalla sorgente.</summary>
    Public Sub fnRefresh()
        _ds.fnRefresh()
    End Sub

    Private Sub _ds_evDataChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _ds.evDataChanged
        Dim idSel As Long = getSelectedId()
        If dgv.DataSource IsNot _ds.ndDt Then
            dgv.DataSource = _ds.ndDt
            For Each col As DataGridViewColumn In dgv.Columns
                Dim dc As DataColumn = _ds.ndDt.Columns(col.DataPropertyName)
                If dc IsNot Nothing Then
                    col.Visible = Not (dc.ColumnName.Equals("id", StringComparison.OrdinalIgnoreCase) OrElse
                                       dc.ColumnName.StartsWith("id_", StringComparison.OrdinalIgnoreCase) OrElse
                                       dc.DataType Is GetType(Byte()))
                    If dc.DataType Is GetType(Date) Then col.DefaultCellStyle.Format = "dd/MM/yyyy"
                    col.DefaultCellStyle.FormatProvider = cultura
                End If
            Next
            ' Mono sizes the columns on their headers alone when the rows come: sized again on the rows
            dgv.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
        End If
        If idSel <> -1 Then fnSelezionaId(idSel)
        RaiseEvent evDataChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub fnSelezionaId(ByVal id As Long)
        For Each r As DataGridViewRow In dgv.Rows
            If fnId(r) = id Then
                Dim col As DataGridViewColumn = dgv.Columns.GetFirstColumn(DataGridViewElementStates.Visible)
                If col IsNot Nothing Then dgv.CurrentCell = r.Cells(col.Index)
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>Numero di righe caricate.</summary>
    Public Function fnCount() As Integer
        If _ds Is Nothing OrElse _ds.ndDt Is Nothing Then Return 0
        Return _ds.ndDt.Rows.Count
    End Function

    Private Function fnRow(ByVal r As DataGridViewRow) As DataRow
        If r Is Nothing OrElse r.IsNewRow Then Return Nothing
        Dim drv As DataRowView = TryCast(r.DataBoundItem, DataRowView)
        If drv Is Nothing Then Return Nothing
        Return drv.Row
    End Function

    Private Function fnId(ByVal r As DataGridViewRow) As Long
        Dim dr As DataRow = fnRow(r)
        If dr Is Nothing OrElse Not dr.Table.Columns.Contains("id") OrElse IsDBNull(dr("id")) Then Return -1
        Return CLng(dr("id"))
    End Function

    ''' <summary>id del record selezionato, -1 se non c'è selezione.</summary>
    Public Function getSelectedId() As Long
        Return fnId(dgv.CurrentRow)
    End Function

    ''' <summary>Indice della riga selezionata, -1 se non c'è selezione.</summary>
    Public Function getSelectedRowIndex() As Integer
        If dgv.CurrentRow Is Nothing Then Return -1
        Return dgv.CurrentRow.Index
    End Function

    ''' <summary>Valore della colonna col nella riga row della griglia.</summary>
    Public Function getValue(ByVal row As Integer, ByVal col As String) As Object
        Return fnRow(dgv.Rows(row))(col)
    End Function

    Private Sub dgv_CellDoubleClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgv.CellDoubleClick
        If e.RowIndex < 0 Then Exit Sub
        Dim id As Long = fnId(dgv.Rows(e.RowIndex))
        If id <> -1 Then RaiseEvent evDoubleClickRecord(Me, New clsDoubleClickRecordEventArgs(id, e.RowIndex))
    End Sub

End Class
