Imports System.ComponentModel
Imports ns.nsDB

''' <summary>Click sul pulsante di ricerca di una cella (riga rowIndex; = numero di righe per la riga nuova).</summary>
Public Class clsCellIcoSfogliaClickEventArgs
    Inherits EventArgs
    ''' <summary>
    ''' Index of a row in the grid, not in lstRecord: deleted records are not shown, so the two can
    ''' differ, and a handler reaches the record through Rows(rowIndex).Tag, which is Nothing for a
    ''' row that has not been edited yet.
    ''' </summary>
    Public rowIndex As Integer
    Public Sub New(ByVal rowIndex As Integer)
        Me.rowIndex = rowIndex
    End Sub
End Class

''' <summary>
''' Griglia di una tabella figlia nei form di modifica: mostra le righe non eliminate di
''' dati.lstTabelleMolti(ndNomeTabella) (di default il Name del controllo) e scrive ogni modifica nella
''' riga; una riga nuova nasce con ndDati.newRow(lstDefault), l'eliminazione passa per deleteRow.
''' Le colonne sono quelle aggiunte con fnAddColumn; la larghezza delle colonne si salva (iSettings).
''' </summary>
Public Class ndGrigliaMolti
    Inherits DataGridView
    Implements iCtlAssociatoMolti, iSettings

    ''' <summary>
    ''' One entry per fnAddColumn call, kept so that the grid columns can be rebuilt whenever the
    ''' child table is bound.
    ''' </summary>
    Private Class clsColonna
        Public col As String
        Public header As String
        Public sfoglia As Boolean
        Public digitazione As Boolean
    End Class

    ''' <summary>
    ''' A column added with sfoglia=True is followed by a button column named col &amp; this suffix.
    ''' The handlers test EndsWith on it to skip data writes and to raise evCellIcoSfogliaClick.
    ''' </summary>
    Private Const suffissoSfoglia As String = "__sfoglia"
    Private lstColonne As New List(Of clsColonna)
    ''' <summary>
    ''' Widths by column name, case-insensitive. They are filled by ColumnWidthChanged and
    ''' set_settings and applied again in fnCreaColonne, so a width survives each rebuild of the
    ''' columns.
    ''' </summary>
    Private lstLarghezze As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
    Private _nomeTabella As String
    Private _datiInfo As clsDatiInfo
    ''' <summary>
    ''' The bound child table. It is Nothing until fnAssocia finds ndNomeTabella in lstTabelleMolti,
    ''' and every handler that touches records exits or is disabled while it is Nothing.
    ''' </summary>
    Private _figli As clsDati
    Private _aggAutomatico As Boolean
    Private _readOnly As Boolean
    ''' <summary>
    ''' Signature taken by setValoriIniziali; isModified compares the current fnFirma with it.
    ''' </summary>
    Private _iniziale As String = ""
    ''' <summary>
    ''' True while the grid itself writes cell values, so that CellValueChanged does not copy them
    ''' back into the records.
    ''' </summary>
    Private inSync As Boolean
    ''' <summary>
    ''' Cells whose text could not be converted to the column type; while any remain, getErr reports
    ''' a blocking error.
    ''' </summary>
    Private cellErrFormato As New HashSet(Of DataGridViewCell)
    ''' <summary>
    ''' Cells marked by setErrEsterni; fnClearErr and a new edit of the cell remove them.
    ''' </summary>
    Private cellErrEsterni As New HashSet(Of DataGridViewCell)

    ''' <summary>Click sul pulsante di ricerca di una colonna aggiunta con sfoglia=True.</summary>
    Public Event evCellIcoSfogliaClick(ByVal e As clsCellIcoSfogliaClickEventArgs)

    ''' <summary>Nome della tabella figlia (Nothing: il Name del controllo).</summary>
    Public Property ndNomeTabella As String
        Get
            Return If(String.IsNullOrEmpty(_nomeTabella), Name, _nomeTabella)
        End Get
        Set(ByVal value As String)
            _nomeTabella = value
        End Set
    End Property

    ''' <summary>La tabella figlia legata (Nothing prima di fnAssocia).</summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property ndDati As clsDati
        Get
            Return _figli
        End Get
    End Property

#Region "colonne"
    Public Sub fnAddColumn(ByVal col As String, ByVal header As String)
        fnAddColumn(col, False, True, header)
    End Sub

    ''' <summary>Colonna col; sfoglia aggiunge un pulsante di ricerca, digitazione False la rende di sola lettura.</summary>
    Public Sub fnAddColumn(ByVal col As String, ByVal sfoglia As Boolean, ByVal digitazione As Boolean, ByVal header As String)
        lstColonne.Add(New clsColonna With {.col = col, .header = header, .sfoglia = sfoglia, .digitazione = digitazione})
        ' Columns added after binding are rebuilt at once. Before binding they wait for fnAssocia,
        ' because the cell type depends on the child table's column type.
        If _figli IsNot Nothing Then fnCreaColonne()
    End Sub

    ''' <summary>True se la colonna col della tabella figlia è un bit.</summary>
    Private Function fnIsBooleano(ByVal col As String) As Boolean
        ' The DataTable of an existing record is checked first. With no records the column info is
        ' asked for instead, and any exception there makes the column a text column.
        If _figli.lstRecord.Count > 0 AndAlso _figli.lstRecord(0).Table.Columns.Contains(col) Then
            Return _figli.lstRecord(0).Table.Columns(col).DataType Is GetType(Boolean)
        End If
        Try
            Return _figli.getColInfo(col).typeCategory = ns.ndEnum.enTypeCategory.booleano
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub fnCreaColonne()
        ' Clearing drops every column, with its cells and width. Widths come back from
        ' lstLarghezze, and fnAssocia refills the rows with fnResync afterwards.
        Columns.Clear()
        For Each c As clsColonna In lstColonne
            Dim dc As DataGridViewColumn
            If fnIsBooleano(c.col) Then
                dc = New DataGridViewCheckBoxColumn
            Else
                dc = New DataGridViewTextBoxColumn
                ' Text cells hold the string from fnFormat; conversion to the record's type
                ' happens only in CellValueChanged through fnConverti.
                dc.ValueType = GetType(String)
            End If
            dc.Name = c.col
            dc.HeaderText = c.header
            ' A column with digitazione False cannot be typed in, but its search button still
            ' raises the event, since CellContentClick checks only _readOnly.
            dc.ReadOnly = Not c.digitazione
            dc.SortMode = DataGridViewColumnSortMode.NotSortable
            If lstLarghezze.ContainsKey(c.col) Then dc.Width = lstLarghezze(c.col)
            Columns.Add(dc)
            If c.sfoglia Then
                Dim bc As New DataGridViewButtonColumn
                bc.Name = c.col & suffissoSfoglia
                bc.HeaderText = ""
                bc.Text = "..."
                bc.UseColumnTextForButtonValue = True
                ' Example: fnAddColumn("cod", True, True, "Codice") yields two grid columns, "cod"
                ' and then a 24-pixel "cod__sfoglia".
                bc.Width = 24
                Columns.Add(bc)
            End If
        Next
    End Sub
#End Region

#Region "righe"
    ''' <summary>Ricarica le righe della griglia dalla tabella figlia.</summary>
    Public Sub fnResync()
        ' The flag covers the whole reload and is reset in Finally, so an exception does not leave
        ' the write-back disabled.
        inSync = True
        Try
            ' The error sets hold cell objects of the rows about to be removed, so they are
            ' emptied together with them.
            cellErrFormato.Clear()
            cellErrEsterni.Clear()
            Rows.Clear()
            If _figli Is Nothing Then Exit Sub
            For Each dr As DataRow In _figli.lstRecordF(False)
                Dim r As DataGridViewRow = Rows(Rows.Add())
                ' The Tag links the grid row to its DataRow; edits, deletions and server errors
                ' all find the record through it.
                r.Tag = dr
                fnMostraRiga(r)
            Next
        Finally
            inSync = False
        End Try
    End Sub

    Private Sub fnMostraRiga(ByVal r As DataGridViewRow)
        Dim dr As DataRow = DirectCast(r.Tag, DataRow)
        For Each c As clsColonna In lstColonne
            ' A listed column that the child table lacks is left blank.
            If Not dr.Table.Columns.Contains(c.col) Then Continue For
            Dim cell As DataGridViewCell = r.Cells(c.col)
            If TypeOf cell Is DataGridViewCheckBoxCell Then
                ' DBNull shows as unchecked.
                cell.Value = Not IsDBNull(dr(c.col)) AndAlso CBool(dr(c.col))
            Else
                cell.Value = fnFormat(dr(c.col))
            End If
        Next
    End Sub

    Private Sub Me_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.CurrentCellDirtyStateChanged
        ' Committing at once makes a check box click fire CellValueChanged immediately, instead of
        ' only when the cell is left.
        If IsCurrentCellDirty AndAlso TypeOf CurrentCell Is DataGridViewCheckBoxCell Then CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub

    ''' <summary>Scrive il valore della cella nella riga (creandola se è la riga nuova).</summary>
    Private Sub Me_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles Me.CellValueChanged
        ' Nothing is written during the grid's own refreshes, when automatic update is off, while
        ' unbound, or for the header row.
        If inSync OrElse Not _aggAutomatico OrElse _figli Is Nothing OrElse e.RowIndex < 0 Then Exit Sub
        Dim col As String = Columns(e.ColumnIndex).Name
        If col.EndsWith(suffissoSfoglia) Then Exit Sub
        Dim r As DataGridViewRow = Rows(e.RowIndex)
        ' The placeholder row has no record. A record is made below only once the row has become a
        ' real row.
        If r.IsNewRow Then Exit Sub
        If r.Tag Is Nothing Then
            ' The first edit of a row without a record creates one, with the defaults of
            ' _datiInfo.lstDefault, or Nothing when no info was given.
            r.Tag = _figli.newRow(If(_datiInfo IsNot Nothing, _datiInfo.lstDefault, Nothing))
            inSync = True
            Try
                Dim v As Object = r.Cells(e.ColumnIndex).Value
                ' fnMostraRiga fills every cell from the new record's defaults, which would
                ' overwrite the value just typed. That value is saved and put back, under inSync
                ' so those writes do not recurse.
                fnMostraRiga(r)
                r.Cells(e.ColumnIndex).Value = v
            Finally
                inSync = False
            End Try
        End If
        Dim dr As DataRow = DirectCast(r.Tag, DataRow)
        ' For a column missing from the table, the typed value stays only in the grid.
        If Not dr.Table.Columns.Contains(col) Then Exit Sub
        Dim cell As DataGridViewCell = r.Cells(e.ColumnIndex)
        Dim ris As Object = Nothing
        ' Editing a cell drops its server error; its ErrorText is rewritten below in either
        ' branch.
        cellErrEsterni.Remove(cell)
        ' When fnConverti returns False the record keeps its old value, and the cell keeps the
        ' typed text with an error mark until a valid value is entered.
        If fnConverti(cell.Value, dr.Table.Columns(col).DataType, ris) Then
            dr(col) = ris
            cellErrFormato.Remove(cell)
            cell.ErrorText = ""
        Else
            cellErrFormato.Add(cell)
            cell.ErrorText = "Valore non valido"
        End If
    End Sub

    Private Sub Me_UserDeletingRow(ByVal sender As Object, ByVal e As DataGridViewRowCancelEventArgs) Handles Me.UserDeletingRow
        ' Cancelling keeps the row on screen when editing is off or automatic update is disabled.
        If _readOnly OrElse Not _aggAutomatico Then e.Cancel = True : Exit Sub
        Dim dr As DataRow = TryCast(e.Row.Tag, DataRow)
        ' deleteRow takes an index in lstRecord, which is why IndexOf is used rather than the grid
        ' row index. A row that was never edited has no record to delete.
        If dr IsNot Nothing Then _figli.deleteRow(_figli.lstRecord.IndexOf(dr))
        ' The removed row's cells leave both error sets, so getErr stops reporting them.
        For Each cell As DataGridViewCell In e.Row.Cells
            cellErrFormato.Remove(cell)
            cellErrEsterni.Remove(cell)
        Next
    End Sub

    ''' <summary>Mono's Delete key removes the rows without UserDeletingRow: the records no longer shown are deleted then.</summary>
    Protected Overrides Function ProcessDataGridViewKey(ByVal e As KeyEventArgs) As Boolean
        ' The base call runs first, so the removed rows are already gone when the shown records
        ' are compared with the table.
        Dim ris As Boolean = MyBase.ProcessDataGridViewKey(e)
        If e.KeyCode = Keys.Delete AndAlso _aggAutomatico AndAlso Not _readOnly AndAlso _figli IsNot Nothing Then
            ' The Tags of the rows still in the grid; each listed record that is not among them is
            ' deleted.
            Dim mostrate = Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Tag).ToList
            For Each dr As DataRow In _figli.lstRecordF(False)
                If Not mostrate.Contains(dr) Then _figli.deleteRow(_figli.lstRecord.IndexOf(dr))
            Next
        End If
        Return ris
    End Function

    Private Sub Me_CellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles Me.CellContentClick
        ' Header clicks are ignored, and so is the button while the grid is read-only; automatic
        ' update is not checked here.
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 OrElse _readOnly Then Exit Sub
        If Columns(e.ColumnIndex).Name.EndsWith(suffissoSfoglia) Then
            RaiseEvent evCellIcoSfogliaClick(New clsCellIcoSfogliaClickEventArgs(e.RowIndex))
        End If
    End Sub

    Private Sub Me_ColumnWidthChanged(ByVal sender As Object, ByVal e As DataGridViewColumnEventArgs) Handles Me.ColumnWidthChanged
        ' Every width change is remembered by name, including changes made by fnCreaColonne and
        ' set_settings and those of button columns.
        lstLarghezze(e.Column.Name) = e.Column.Width
    End Sub

    Private Sub Me_DataError(ByVal sender As Object, ByVal e As DataGridViewDataErrorEventArgs) Handles Me.DataError
        ' Grid format errors are suppressed instead of thrown; a bad value is reported through
        ' cellErrFormato instead.
        e.ThrowException = False
    End Sub
#End Region

#Region "iCtlAssociatoMolti"
    Public Sub fnInitialize(ByVal dati As clsDati, ByVal datiInfo As clsDatiInfo) Implements iCtlAssociato.fnInitialize
        ' Only the info is kept here; the table is bound in fnAssocia.
        _datiInfo = datiInfo
    End Sub

    Public Sub fnAssocia(ByVal dati As clsDati, ByVal datiInfo As clsDatiInfo) Implements iCtlAssociatoMolti.fnAssocia
        _datiInfo = datiInfo
        _figli = Nothing
        ' If the table is not found the grid stays unbound: the columns are not rebuilt, the rows
        ' are emptied and fnAggiornaAspetto makes it read-only.
        If dati.lstTabelleMolti IsNot Nothing AndAlso dati.lstTabelleMolti.ContainsKey(ndNomeTabella) Then _figli = dati.lstTabelleMolti(ndNomeTabella)
        ' fnIsBooleano needs the bound table, so the columns are built only after _figli is set
        ' and before fnResync looks cells up by column name.
        If _figli IsNot Nothing Then fnCreaColonne()
        fnResync()
        fnAggiornaAspetto(enAggiornaAspetto.tutto)
    End Sub

    ''' <summary>La griglia mostra i suoi errori nelle celle, non nel messaggio del form.</summary>
    Public WriteOnly Property ndVisualizzaMessaggio As delVisualizzaMessaggio Implements iCtlAssociato.ndVisualizzaMessaggio
        Set(ByVal value As delVisualizzaMessaggio)
        End Set
    End Property

    Public Sub onAssociaAllControlEnd() Implements iCtlAssociato.onAssociaAllControlEnd
    End Sub

    ''' <summary>Fotografia dei valori della tabella figlia (righe, valori, eliminate).</summary>
    Private Function fnFirma() As String
        If _figli Is Nothing Then Return ""
        Dim sb As New System.Text.StringBuilder
        ' Each record of lstRecord adds its values, each followed by ChrW(1), and then ChrW(2). So
        ' adding or removing a record, or changing any value, changes the string; "ab","c" and
        ' "a","bc" give different signatures.
        For Each dr As DataRow In _figli.lstRecord
            For Each v As Object In dr.ItemArray
                sb.Append(fnFormat(v)).Append(ChrW(1))
            Next
            sb.Append(ChrW(2))
        Next
        Return sb.ToString
    End Function

    <Browsable(False)>
    Public ReadOnly Property isModified As Boolean Implements iCtlAssociato.isModified
        Get
            ' The signature is rebuilt from all values on every call.
            Return fnFirma() <> _iniziale
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property ndAggAutomatico As Boolean Implements iCtlAssociato.ndAggAutomatico
        Get
            Return _aggAutomatico
        End Get
        Set(ByVal value As Boolean)
            _aggAutomatico = value
        End Set
    End Property

    Public Sub setValoriIniziali() Implements iCtlAssociato.setValoriIniziali
        ' Call this after the data is loaded; isModified then reports changes from this point.
        _iniziale = fnFirma()
    End Sub

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property ndReadOnly As Boolean Implements iCtlAssociatoMolti.ndReadOnly
        Get
            Return _readOnly
        End Get
        Set(ByVal value As Boolean)
            _readOnly = value
            fnAggiornaAspetto(enAggiornaAspetto.tutto)
        End Set
    End Property

    Public Sub fnAggiornaAspetto(ByVal tipo As enAggiornaAspetto) Implements iCtlAssociato.fnAggiornaAspetto
        ' Editing is allowed only when the grid is bound and not read-only.
        Dim editabile As Boolean = Not _readOnly AndAlso _figli IsNot Nothing
        [ReadOnly] = Not editabile
        AllowUserToAddRows = editabile
        AllowUserToDeleteRows = editabile
        ' A grey background marks the grid as not editable.
        DefaultCellStyle.BackColor = If(editabile, SystemColors.Window, SystemColors.Control)
        Invalidate()
    End Sub

    ''' <summary>Bloccante se una cella ha un valore non valido; esterno se il server ha segnalato errori sulle righe.</summary>
    Public Function getErr() As clsErrore Implements iCtlAssociato.getErr
        ' A format error takes precedence over server errors. For server errors only one cell's
        ' text is returned, chosen by HashSet order.
        If cellErrFormato.Count > 0 Then Return New clsErrore(enTipoErrore.bloccante, "Valore non valido")
        If cellErrEsterni.Count > 0 Then Return New clsErrore(enTipoErrore.esterno, cellErrEsterni.First.ErrorText)
        Return New clsErrore(enTipoErrore.nessuno, "")
    End Function

    Public Sub fnClearErr() Implements iCtlAssociato.fnClearErr
        ' Only server marks are cleared; format errors stay until the cell gets a valid value.
        For Each cell As DataGridViewCell In cellErrEsterni
            cell.ErrorText = ""
        Next
        cellErrEsterni.Clear()
    End Sub

    ''' <summary>Segna in rosso le celle delle righe (per id e colonna) indicate dal server.</summary>
    Public Sub setErrEsterni(ByVal lst As clsLstErrori, ByVal blnAggiungi As Boolean) Implements iCtlAssociatoMolti.setErrEsterni
        ' With blnAggiungi True earlier marks are kept and the new ones are added.
        If Not blnAggiungi Then fnClearErr()
        If lst Is Nothing Then Exit Sub
        For Each err As clsCampoErrore In lst
            For Each r As DataGridViewRow In Rows
                Dim dr As DataRow = TryCast(r.Tag, DataRow)
                ' Errors are matched on the record's "id" column. Rows without a record, without
                ' that column or with a null id are skipped.
                If dr Is Nothing OrElse Not dr.Table.Columns.Contains("id") OrElse IsDBNull(dr("id")) OrElse CLng(dr("id")) <> err.id Then Continue For
                For Each cell As DataGridViewCell In r.Cells
                    ' Names are compared case-insensitively, so a button column, named with the
                    ' suffix, never matches a field name.
                    If String.Equals(Columns(cell.ColumnIndex).Name, err.colName, StringComparison.OrdinalIgnoreCase) Then
                        cell.ErrorText = err.descr
                        cellErrEsterni.Add(cell)
                    End If
                Next
            Next
        Next
    End Sub
#End Region

#Region "iSettings"
    ''' <summary>Larghezze delle colonne, testo "colonna=larghezza;..." in UTF-8.</summary>
    Public Function get_settings(ByVal admin As Boolean) As Byte() Implements iSettings.get_settings
        Dim lst As New List(Of String)
        For Each c As DataGridViewColumn In Columns
            ' Example: "cod" at 80 and its button column give "cod=80;cod__sfoglia=24". The admin
            ' argument is not used.
            lst.Add(c.Name & "=" & c.Width)
        Next
        Return System.Text.Encoding.UTF8.GetBytes(String.Join(";", lst))
    End Function

    Public Sub set_settings(ByVal admin As Boolean, ByVal value As Object) Implements iSettings.set_settings
        ' A value that is not a byte array is ignored.
        If Not TypeOf value Is Byte() Then Exit Sub
        For Each s As String In System.Text.Encoding.UTF8.GetString(DirectCast(value, Byte())).Split(";"c)
            Dim kv As String() = s.Split("="c)
            Dim w As Integer
            ' An entry without exactly one "=", with a non-numeric width or with a width of 0 or
            ' less is skipped; "cod=0" and "cod" both leave the width unchanged.
            If kv.Length = 2 AndAlso Integer.TryParse(kv(1), w) AndAlso w > 0 Then
                ' The width is stored even when the column does not exist yet, so fnCreaColonne
                ' applies it when the column is built.
                lstLarghezze(kv(0)) = w
                If Columns.Contains(kv(0)) Then Columns(kv(0)).Width = w
            End If
        Next
    End Sub
#End Region

End Class
