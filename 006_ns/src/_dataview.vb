Imports System.Data.OleDb
Imports System.Windows.Forms

Public Module _dataview
    ''' <summary>
    ''' Ritorna un'oggetto AutoCompleteStringCollection popolato dai valori della coloneste la riga
    ''' </summary>
    ''' <param name="dv">Datatable della lista</param>
    ''' <param name="colValue">campo dt da cui estrarre il valore</param>
    ''' <remarks>Apri per maggiori informazioni sulla funzione "ndToAutoCompleteStringCollection"</remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndToAutoCompleteStringCollection(dv As DataView, Optional colValue As String = "value") As AutoCompleteStringCollection
        Dim dtStrCol As New AutoCompleteStringCollection
        ' Values are read through DataRowView, so they follow the view's sort, RowFilter and row
        ' version. CStr throws on DBNull.
        Dim valori As IEnumerable(Of String) = From r As DataRowView In dv Select CStr(r(colValue))
        dtStrCol.AddRange(valori.ToArray)
        Return dtStrCol
    End Function


    ''' <summary>
    ''' Elenca stringa di tutti i valori del campo specificato della lista separati dalla stringa "Separatore"
    ''' </summary>
    ''' <param name="campo">campo</param>
    ''' <param name="blnDistinct">estrarre valori distinti del campo specificato</param>
    ''' <param name="filtro">filtro sulla base delle condizioni specificate nella funzione delReport</param>
    <Runtime.CompilerServices.Extension()>
    Public Function ndToString(dv As DataView, campo As String, filtro As delegati.delListToStringFiltro, Optional ByVal blnDistinct As Boolean = False) As String
        ' Default wrapping: "(", ")" and ",".
        Return dv.ndToString(campo, "(", ")", ",", filtro, blnDistinct)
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
    Public Function ndToString(dv As DataView, campo As String, strInizio As String, strFine As String, strSeparatore As String, filtro As delegati.delListToStringFiltro, Optional ByVal blnDistinct As Boolean = False) As String
        ' A Nothing or empty view returns "".
        If IsNothing(dv) OrElse dv.Count = 0 Then Return ""

        ' Rows are listed in view order and only if they pass its filter, but their values are
        ' then read from the DataRow itself, not through the DataRowView.
        Dim lista As New List(Of DataRow)(dv.Count)
        For i As Int32 = 0 To dv.Count - 1
            lista.Add(dv(i).Row)
        Next

        Return lista.ndToString(campo, strInizio, strFine, strSeparatore, filtro, blnDistinct)
    End Function

    <Runtime.CompilerServices.Extension()> _
    Public Function ndToList(dv As DataView) As List(Of DataRow)
        ' Only the rows the view exposes, in view order.
        Dim lst As New List(Of DataRow)
        For i As Int32 = 0 To dv.Count - 1
            lst.Add(dv(i).Row)
        Next
        Return lst
    End Function

#Region " Popolare Tipi Base "

    <Runtime.CompilerServices.Extension()> _
    Public Function ndToList(dv As DataView, colNameInt64 As String) As List(Of Int64)
        Dim listIds As New List(Of Int64)
        For i As Int32 = 0 To dv.Count - 1
            ' Implicit Int64 conversion read from the underlying DataRow. DBNull throws.
            listIds.Add(dv(i).Row(colNameInt64))
        Next
        Return listIds
    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndToList(Of T)(dv As DataView, colName As String) As List(Of T)
        Dim listValues As New List(Of T)
        For i As Int32 = 0 To dv.Count - 1
            ' Implicit conversion to T, read from the underlying DataRow. DBNull is not skipped.
            listValues.Add(dv(i).Row(colName))
        Next
        Return listValues
    End Function

#End Region

End Module
