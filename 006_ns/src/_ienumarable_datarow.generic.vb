' Collects one column's values from a sequence of rows into a typed list, skipping DBNull cells,
' keeping only rows the filter accepts when one is given, and optionally only each value's first
' occurrence.
Partial Public Module _ienumarable_datarow
    <Runtime.CompilerServices.Extension()> _
    Public Function ndToList(Of T)(lst As IEnumerable(Of DataRow), nomeCampo As String, filtro As delegati.delListToStringFiltro, _
                                    Optional ByVal blnDistinct As Boolean = False) As List(Of T)
        Dim ris As New List(Of T)

        'controlla se la lista è vuota
        If lst.Count = 0 Then Return ris

        ' hs exists only when distinct is requested; it tracks values already added, so ris keeps
        ' first-seen order, e.g. 3,1,3,2 becomes 3,1,2.
        Dim hs As HashSet(Of T) = Nothing
        If blnDistinct Then hs = New HashSet(Of T)
        If IsNothing(filtro) Then
            For i As Int32 = 0 To lst.Count - 1
                'salta tutti i campi vuoti
                If IsDBNull(lst(i)(nomeCampo)) Then Continue For

                ' The cell is converted to T implicitly; a value not convertible to T throws here.
                Dim item As T = lst(i)(nomeCampo)
                If blnDistinct Then
                    If Not hs.Contains(item) Then
                        hs.Add(item)
                        ris.Add(item)
                    End If
                Else
                    ris.Add(item)
                End If
            Next
        Else
            ' Rows whose field is DBNull are skipped before the filter runs, so the filter never
            ' sees them.
            For i As Int32 = 0 To lst.Count - 1
                'salta tutti i campi vuoti
                If IsDBNull(lst(i)(nomeCampo)) Then Continue For

                'se ha passato il filtro
                If filtro(lst(i)) Then
                    Dim item As T = lst(i)(nomeCampo)
                    If blnDistinct Then
                        If Not hs.Contains(item) Then
                            hs.Add(item)
                            ris.Add(item)
                        End If
                    Else
                        ris.Add(item)
                    End If
                End If
            Next
        End If

        Return ris
    End Function
End Module
