''' <summary>
''' Shared helpers that build a one-line postal address, refresh the grid of an open
''' frmVCaricoScarico child window, and blank NULL string fields in data rows.
''' </summary>
Public Module modFunzioni
    Public Function calcolaIndirizzo(ByVal ind As String, ByVal nCivico As String, _
                                ByVal cap As String, ByVal comune As String, ByVal provincia As String) As String

        calcolaIndirizzo = ""

        calcolaIndirizzo = ind
        If nCivico <> "" Then
            calcolaIndirizzo = calcolaIndirizzo & ", " & nCivico
        End If

        ' The comma appears only when a house number is given: "Via Roma", "12", "00100", "Roma",
        ' "RM" gives "Via Roma, 12 00100 Roma (RM)".
        calcolaIndirizzo = calcolaIndirizzo & " " & cap & " " & comune & " (" & provincia & ")"
    End Function
    Public Sub aggiornaRegistroCS(ByVal frmAvvio As frmAvvio)
        Dim i As Integer
        ' Only the first matching child is refreshed; if none is open, nothing happens.
        For i = 0 To frmAvvio.MdiChildren.Length - 1
            ' The type match is exact, so a form derived from frmVCaricoScarico is skipped.
            If frmAvvio.MdiChildren(i).GetType() Is GetType(frmVCaricoScarico) Then
                CType(frmAvvio.MdiChildren(i), frmVCaricoScarico).dgv.fnRefresh()
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' The text fields never filled are NULL in the rows read; the prints take them as empty.
    ''' </summary>
    Public Sub svuotaTestiNulli(ByVal ParamArray righe() As DataRow)
        For Each dr As DataRow In righe
            For Each col As DataColumn In dr.Table.Columns
                ' Columns of other types keep their NULL.
                If col.DataType Is GetType(String) AndAlso IsDBNull(dr(col)) Then dr(col) = ""
            Next
        Next
    End Sub
End Module
