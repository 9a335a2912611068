Imports System.Text

Partial Public Module _ienumarable_datarow
    ''' <summary>
    ''' The column name is resolved to an ordinal through the first row's Table, so every row must
    ''' belong to that table. The default wrapping turns values 3 and 5 into "(3,5)".
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function ndToString(lst As IEnumerable(Of DataRow), campo As String, _
                               filtro As delegati.delListToStringFiltro, _
                               Optional ByVal blnDistinct As Boolean = False) As String
        'controlla se la lista è vuota
        If lst.Count = 0 Then Return ""

        Return ndToString(lst, lst(0).Table.Columns(campo).Ordinal, "(", ")", ",", filtro, blnDistinct)
    End Function
    ''' <summary>
    ''' Same as above, with caller-chosen delimiters. A Nothing or empty list returns "".
    ''' </summary>
    <Runtime.CompilerServices.Extension()> _
    Public Function ndToString(lst As IEnumerable(Of DataRow), campo As String, _
                       strInizio As String, strFine As String, strSeparatore As String, _
                       filtro As delegati.delListToStringFiltro, _
                       Optional ByVal blnDistinct As Boolean = False) As String
        If IsNothing(lst) OrElse lst.Count = 0 Then Return ""

        Return ndToString(lst, lst(0).Table.Columns(campo).Ordinal, strInizio, strFine, strSeparatore, filtro, blnDistinct)
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function ndToString(lst As IEnumerable(Of DataRow), idxCampo As Int32, _
                               filtro As delegati.delListToStringFiltro, _
                               Optional ByVal blnDistinct As Boolean = False) As String
        Return ndToString(lst, idxCampo, "(", ")", ",", filtro, blnDistinct)
    End Function
    ''' <summary>
    ''' Elenca stringa di tutti i valori del campo specificato della lista separati dalla stringa "Separatore"
    ''' </summary>
    ''' <param name="strInizio">inizio della stringa</param>
    ''' <param name="strSeparatore">stringa da aepporre tra ogni record della lista</param>
    ''' <param name="strFine">Fine della stringa da allegare alla stringa</param>
    ''' <param name="blnDistinct">estrarre valori distinti del campo specificato</param>
    ''' <param name="filtro">filtro sulla base delle condizioni specificate nella funzione delReport</param>
    <Runtime.CompilerServices.Extension()> _
    Public Function ndToString(lst As IEnumerable(Of DataRow), idxCampo As Int32, strInizio As String, strFine As String, strSeparatore As String, _
                               filtro As delegati.delListToStringFiltro, _
                               Optional ByVal blnDistinct As Boolean = False) As String
        ' This core overload takes a column index. It returns "" when nothing is written, not
        ' strInizio & strFine.
        If IsNothing(lst) OrElse lst.Count = 0 Then Return ""

        ' The builder starts with strInizio, so any length beyond strInizio.Length means at least
        ' one value was appended.
        Dim sb As New StringBuilder(strInizio, 1000)

        ' Distinct works on the ToString text, with an ordinal, case-sensitive comparison. The
        ' dictionary value is only a placeholder.
        Dim d As Dictionary(Of String, DBNull)
        If blnDistinct Then
            d = New Dictionary(Of String, DBNull)
        Else
            d = Nothing
        End If

        'qui per ottimizzare posso solo testare l'oggetto filtro rispetto allo stato
        If IsNothing(filtro) Then
            For i As Int32 = 0 To lst.Count - 1
                ' DBNull becomes "", so null fields are skipped by the blank check along with
                ' whitespace-only text.
                Dim str As String = lst(i)(idxCampo).ToString
                'salta i campi vuoti
                If str.Trim = "" Then Continue For

                If blnDistinct Then
                    If d.ContainsKey(str) = False Then
                        d.Add(str, DBNull.Value)
                        sb.Append(str & strSeparatore)
                    End If
                Else
                    sb.Append(str & strSeparatore)
                End If
            Next
            ' Cuts the trailing separator before closing. With "(", ")", "," and values 3, 5 the
            ' builder holds "(3,5," and returns "(3,5)".
            If sb.Length > strInizio.Length Then
                sb.Remove(sb.Length - strSeparatore.Length, strSeparatore.Length)
                sb.Append(strFine)
                Return sb.ToString
            Else
                Return ""
            End If
        Else
            ' The filter runs before the field is read, so rejected rows are never converted.
            For i As Int32 = 0 To lst.Count - 1
                'verifica se la riga passa il filtro condizioni
                If filtro(lst(i)) Then
                    Dim str As String = lst(i)(idxCampo).ToString
                    'salta i campi vuoti
                    If str.Trim = "" Then Continue For

                    If blnDistinct Then
                        If d.ContainsKey(str) = False Then
                            d.Add(str, DBNull.Value)
                            sb.Append(str & strSeparatore)
                        End If
                    Else
                        sb.Append(str & strSeparatore)
                    End If
                End If
            Next
            ' Same trimming as the unfiltered branch.
            If sb.Length > strInizio.Length Then
                sb.Remove(sb.Length - strSeparatore.Length, strSeparatore.Length)
                sb.Append(strFine)
                Return sb.ToString
            Else
                Return ""
            End If
        End If
    End Function
End Module
