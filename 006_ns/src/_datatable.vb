Imports System.Data.OleDb
Imports System.Windows.Forms

Public Module _datatable
    ''' <summary>
    ''' Called once for every row added to a leaf node. It receives that row and the leaf, so totals
    ''' can accumulate on the node.
    ''' </summary>
    Public Delegate Sub delTotaliDT(ByVal dr As DataRow, ByVal node As A._clsAppoggio.clsNodeDT)

#Region " Select in WinForm "

    ''' <summary>
    ''' Ritorna un'oggetto AutoCompleteStringCollection popolato dai valori della coloneste la riga
    ''' </summary>
    ''' <param name="dt">Datatable della lista</param>
    ''' <param name="colValue">campo dt da cui estrarre il valore</param>
    ''' <remarks>Apri per maggiori informazioni sulla funzione "ndToAutoCompleteStringCollection"</remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndToAutoCompleteStringCollection(dt As DataTable, Optional colValue As String = "value") As AutoCompleteStringCollection
        Dim dtStrCol As New AutoCompleteStringCollection
        ' CStr throws on DBNull, so colValue must hold no nulls. Rows are taken in dt.Rows order.
        Dim valori As IEnumerable(Of String) = From r As DataRow In dt.Rows Select CStr(r(colValue))
        dtStrCol.AddRange(valori.ToArray)

        Return dtStrCol
    End Function

#End Region

    <Runtime.CompilerServices.Extension()> _
    Public Function ndToList(dt As DataTable) As List(Of DataRow)
        ' Holds references to the table's rows in dt.Rows order.
        Dim lst As New List(Of DataRow)
        For i As Int32 = 0 To dt.Rows.Count - 1
            lst.Add(dt.Rows(i))
        Next
        Return lst
    End Function



#Region " Popolare Tipi Base "

    <Runtime.CompilerServices.Extension()> _
    Public Function ndToList(dt As DataTable, colNameInt64 As String) As List(Of Int64)
        Dim listIds As New List(Of Int64)
        For i As Int32 = 0 To dt.Rows.Count - 1
            ' Each value converts implicitly to Int64. Unlike the filtered overloads, DBNull is
            ' not skipped and throws.
            listIds.Add(dt.Rows(i)(colNameInt64))
        Next
        Return listIds
    End Function


    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndToList(Of T)(dt As DataTable, colName As String) As List(Of T)
        Dim listValues As New List(Of T)
        For i As Int32 = 0 To dt.Rows.Count - 1
            ' Same as the Int64 version: implicit conversion to T, with no DBNull skipping.
            listValues.Add(dt.Rows(i)(colName))
        Next
        Return listValues
    End Function

    ''' <summary>
    ''' Ottiene la lista dei valori di un campo della DataTable, estraendo valori doppi o distinti
    ''' </summary>
    ''' <param name="nomeCampo">Nome del campo da utilizzare per estrarre i valori dalla DataTable</param>
    ''' <param name="blnDistinct">Estrae valori distinti</param>
    ''' <param name="filtro">da utilizzare per ottenere solo alcuni dei valori. valori ottenuti in OR tra loro</param>
    <Runtime.CompilerServices.Extension()> _
    Public Function ndToList(Of T)(dt As DataTable, nomeCampo As String, filtro As delegati.delListToStringFiltro, _
                                    Optional ByVal blnDistinct As Boolean = False) As List(Of T)
        ' Goes through the IEnumerable(Of DataRow) overload, which skips DBNull values.
        Return dt.AsEnumerable.ndToList(Of T)(nomeCampo, filtro, blnDistinct)
    End Function

#End Region


    ''' <summary>
    ''' ritorna un Treee compsoto da N Nodi.
    ''' nei valore dei Nodi è messo un nodo 
    ''' </summary>
    <Runtime.CompilerServices.Extension()> _
    Public Function ndToTree(dt As DataTable, fnTot As delTotaliDT, nCol As Int32) As A._clsAppoggio.clsNodeDT
        'Recupero il nome delle prime nCol colonne e creo una stringa
        Dim str(nCol - 1) As String
        ' The tree levels are the first nCol columns in table order. An nCol larger than the
        ' column count throws.
        For i As Int32 = 0 To nCol - 1
            str(i) = dt.Columns(i).ColumnName
        Next

        Return dt.ndToTree(fnTot, str)
    End Function

    ''' <summary>
    ''' ritorna un Treee compsoto da N Nodi.
    ''' nei valore dei Nodi è messo un nodo 
    ''' </summary>
    ''' <param name="dt">DataTable da usare per estrarre il treee</param>
    ''' <param name="lstCol">Campi da estrarre l'albero.</param>
    <Runtime.CompilerServices.Extension()> _
    Public Function ndToTree(dt As DataTable, fnTot As delTotaliDT, ParamArray lstCol() As String) As A._clsAppoggio.clsNodeDT
        ' The root has no parent and no value. Each call below consumes one run of rows and moves
        ' i forward through the ByRef pos.
        Dim nodeR As New A._clsAppoggio.clsNodeDT(Nothing)

        Dim i As Int32 = 0
        ' Rows must be sorted by lstCol in order. Only adjacent rows are grouped, so a key that
        ' reappears later starts a second sibling node.
        While i < dt.Rows.Count
            ndToTreeRic(dt, fnTot, nodeR, i, 0, lstCol)
        End While

        Return nodeR
    End Function

    ''' <summary>
    ''' Adds one child of nodeP for the group that starts at pos. The last level collects rows; the
    ''' others recurse. It returns with pos on the first row outside the group.
    ''' </summary>
    Private Sub ndToTreeRic(dt As DataTable, fnTot As delTotaliDT, nodeP As A._clsAppoggio.clsNodeDT, _
                            ByRef pos As Int32, _
                            liv As Int32, _
                            ParamArray lstCol() As String)
        ' The value holds the whole key path, not only this level. With lstCol {"A","B"} at liv 1
        ' it is {row("A"), row("B")}.
        Dim oldValue(liv) As Object
        Dim nodeC As New A._clsAppoggio.clsNodeDT(nodeP)

        For i As Int32 = 0 To liv
            oldValue(i) = dt.Rows(pos)(lstCol(i))
        Next
        nodeC.value = oldValue
        nodeP.nodes.Add(nodeC)

        Do
            ' Leaf level: the group's key covers every column in lstCol.
            If liv = lstCol.Length - 1 Then
                'chiamata al termine della ricorsione
                'devo creare la lista delle dr
                nodeC.lstDr = New List(Of DataRow)
                Dim dr As DataRow
                Do 'carica lista dr
                    dr = dt.Rows(pos)
                    ' The first row always matches, because nodeC.value was read from it.
                    If isEqual(dr, nodeC.value, lstCol) Then
                        'aggiungo questa dr
                        nodeC.lstDr.Add(dr)

                        'verifico se devo fare i totali sul nodo
                        If IsNothing(fnTot) = False Then fnTot(dr, nodeC)

                        'passo alla riga successiva
                        pos += 1
                    Else
                        'ho finito le dr che fanno parte di questo campo
                        Exit Sub
                    End If
                Loop While pos < dt.Rows.Count
            Else
                ' The recursive call consumes one child group. The loop then starts a sibling
                ' while the next row still matches this node's key prefix.
                ndToTreeRic(dt, fnTot, nodeC, pos, liv + 1, lstCol)
            End If
            'Se il ciclo non ha esaurito le righe
            'Controllo se la riga in posizione pos appartiene ancora al nodo
            'se lo è semplicemente ripeto ancora il ciclo che legge le dr e le carica nella lstDr. senza creare il nodo
            'interno
        Loop While pos < dt.Rows.Count AndAlso isEqual(dt.Rows(pos), oldValue, lstCol) = True

    End Sub

    ''' <summary>
    ''' Compares only the first oldValue.Length columns using Object.Equals. A boxed Int32 1 and
    ''' Int64 1 differ, and DBNull equals DBNull.
    ''' </summary>
    Private Function isEqual(ByVal dr As DataRow, ByVal oldValue As Object(), ByVal lstCol() As String) As Boolean
        For i As Int32 = 0 To oldValue.Length - 1
            If dr(lstCol(i)).Equals(oldValue(i)) = False Then
                Return False
            End If
        Next
        Return True
    End Function


    ''' <summary>
    ''' Elenca stringa di tutti i valori del campo specificato della lista separati dalla stringa "Separatore"
    ''' </summary>
    ''' <param name="campo">campo</param>
    ''' <param name="blnDistinct">estrarre valori distinti del campo specificato</param>
    ''' <param name="filtro">filtro sulla base delle condizioni specificate nella funzione delReport</param>
    <Runtime.CompilerServices.Extension()> _
    Public Function ndToString(dt As DataTable, campo As String, filtro As delegati.delListToStringFiltro, Optional ByVal blnDistinct As Boolean = False) As String
        ' Default wrapping: "(", ")" and ",".
        Return dt.ndToString(campo, "(", ")", ",", filtro, blnDistinct)
    End Function

    ''' <summary>
    ''' Elenca stringa di tutti i valori del campo specificato della lista separati dalla stringa "Separatore"
    ''' </summary>
    ''' <param name="strInizio">inizio della stringa</param>
    ''' <param name="strFine">Fine della stringa da allegare alla stringa</param>
    ''' <param name="strSeparatore">stringa da aepporre tra ogni record della lista</param>
    ''' <param name="blnDistinct">estrarre valori distinti del campo specificato</param>
    ''' <param name="filtro">filtro sulla base delle condizioni specificate nella funzione delReport</param>
    <Runtime.CompilerServices.Extension()> _
    Public Function ndToString(dt As DataTable, campo As String, strInizio As String, strFine As String, strSeparatore As String, filtro As delegati.delListToStringFiltro, Optional ByVal blnDistinct As Boolean = False) As String
        ' A Nothing or empty table returns "".
        If IsNothing(dt) OrElse dt.Rows.Count = 0 Then Return ""

        ' Copies row references in dt.Rows order so the list overload can index them.
        Dim lista As New List(Of DataRow)(dt.Rows.Count)
        For i As Int32 = 0 To dt.Rows.Count - 1
            lista.Add(dt.Rows(i))
        Next

        Return lista.ndToString(campo, strInizio, strFine, strSeparatore, filtro, blnDistinct)
    End Function

End Module
