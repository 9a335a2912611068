' Builds a yearly summary grid from the formulari table and opens it in a new Excel workbook.
' ndCreaMUD asks for a year and totals the kilograms per cer and statoFisico for record type 2 in
' that year. For each group it queries the receivers and transporters and writes them into a
' string grid that ndAllarga enlarges before each block is written. fnPasteArray then pastes the
' grid onto the active sheet, using getColumnLetter to build the range address.
Imports nsClient
Imports ns

Module modMUD

    Public Sub ndCreaMUD()
        Dim anno As Integer = Now.Year - 1
        Dim annoMud As String = InputBox("Inserire l'anno a cui si riferisce il MUD: ", "Anno", anno)
        ' InputBox returns an empty string when the user cancels, so cancelling exits quietly.
        If annoMud = "" Then Exit Sub
        If Not IsNumeric(annoMud) Then
            app.msgBox("Anno non corretto", enMsgType.warning, enMsgButton.ok)
            Exit Sub
        Else
            ' CInt rounds a numeric string that is not a whole number, so "2020.6" becomes 2021
            ' before the range checks.
            anno = CInt(annoMud)
            If anno < 2009 Then
                app.msgBox("L'anno non può essere antecedente al 2009", enMsgType.warning, enMsgButton.ok)
                Exit Sub
            End If
            If anno > Now.Year Then
                app.msgBox("L'anno non può essere successivo all'anno in corso", enMsgType.warning, enMsgButton.ok)
                Exit Sub
            End If
        End If
        ' The two dates bound the query filter to the chosen calendar year, from 1 January to 31
        ' December.
        Dim da As New Date(anno, 1, 1)
        Dim a As Date = New Date(anno, 12, 31)
        Using cn = db.fnOpenCn
            ' Each group's weight uses quantitaKgVerificato where pesoDaVerificare is non-zero and
            ' quantitaKg otherwise. max gives a single description per group.
            Dim cmd As New SqlClient.SqlCommand("select cer, statoFisico, max(descrizioneCER) descrizioneCER, sum(case when pesoDaVerificare=0 then quantitaKg else quantitaKgVerificato end) totKg from formulari where tipoRecord=2 and dataFormulario between @da and @a group by cer, statoFisico order by cer", cn)
            cmd.Parameters.Add("@da", SqlDbType.DateTime).Value = da
            cmd.Parameters.Add("@a", SqlDbType.DateTime).Value = a
            Dim dt As DataTable = db.fnExeDT(cmd)
            ' Rows start at 0 to 2000 and columns 0 to 20; the rows grow when a block needs more.
            ' Each code block takes 4 rows plus one per receiver and one per
            ' transporter.
            Dim x(2000, 20) As String
            Dim riga As Integer = 0
            For Each dr As DataRow In dt.Rows
                ' This uses the same year and weight rule, narrowed to this group's code and
                ' state. Grouping on the receiver's fields yields one row per distinct receiver.
                cmd = New SqlClient.SqlCommand("select id_Aziende__Des,desRagioneSociale,desProvincia,desIndirizzo,desNCivico,desComune,desCAP,desCodiceFiscale, sum(case when pesoDaVerificare=0 then quantitaKg else quantitaKgVerificato end) totKg from formulari where tipoRecord=2 and dataFormulario between @da and @a and cer = @cer and statoFisico=@statoFisico group by id_Aziende__Des,desRagioneSociale,desProvincia,desIndirizzo,desNCivico,desComune,desCAP,desCodiceFiscale", cn)
                cmd.Parameters.Add("@da", SqlDbType.DateTime).Value = da
                cmd.Parameters.Add("@a", SqlDbType.DateTime).Value = a
                cmd.Parameters.Add("@cer", SqlDbType.VarChar).Value = dr("cer")
                cmd.Parameters.Add("@statoFisico", SqlDbType.SmallInt).Value = dr("statoFisico")
                Dim dtDes As DataTable = db.fnExeDT(cmd)
                ' Transporters are grouped the same way, but only their descriptions reach the
                ' grid.
                cmd = New SqlClient.SqlCommand("select id_Aziende__Tra,traRagioneSociale,traProvincia,traIndirizzo,traNCivico,traComune,traCAP,traCodiceFiscale, sum(case when pesoDaVerificare=0 then quantitaKg else quantitaKgVerificato end) totKg from formulari where tipoRecord=2 and dataFormulario between @da and @a and cer = @cer and statoFisico=@statoFisico group by id_Aziende__Tra,traRagioneSociale,traProvincia,traIndirizzo,traNCivico,traComune,traCAP,traCodiceFiscale", cn)
                cmd.Parameters.Add("@da", SqlDbType.DateTime).Value = da
                cmd.Parameters.Add("@a", SqlDbType.DateTime).Value = a
                cmd.Parameters.Add("@cer", SqlDbType.VarChar).Value = dr("cer")
                cmd.Parameters.Add("@statoFisico", SqlDbType.SmallInt).Value = dr("statoFisico")
                Dim dtTra As DataTable = db.fnExeDT(cmd)
                ' The grid is grown before writing so the block's indices stay in bounds. With
                ' riga 10, 2 receivers and 3 transporters, 19 rows are requested. The header,
                ' label, receiver and transporter rows fill indices 10 to 17, 18 stays blank, and
                ' the next block starts at 19.
                x = ndAllarga(x, riga + 4 + dtDes.Rows.Count + dtTra.Rows.Count)
                x(riga, 0) = dr("cer")
                x(riga, 1) = ndStatoFisico(dr("statoFisico"))
                x(riga, 2) = dr("totKg")
                x(riga, 3) = dr("descrizioneCer")
                ' Column 0 holds the code, 1 the state label, 2 the kilograms and 3 the
                ' description.
                riga += 1
                x(riga, 1) = "destinatari"
                riga += 1
                For Each drD As DataRow In dtDes.Rows
                    x(riga, 2) = drD("totKg")
                    x(riga, 3) = ndAziendaDes(drD)
                    riga += 1
                Next
                x(riga, 1) = "trasportatori"
                riga += 1
                For Each drT As DataRow In dtTra.Rows
                    x(riga, 3) = ndAziendaTra(drT)
                    riga += 1
                Next
                ' This skips one empty row to separate consecutive blocks.
                riga += 1
            Next
            ' This local app is the Excel instance and hides the app used for the message boxes
            ' above.
            Dim app As New Excel.Application
            Dim wb As Excel.Workbook = app.Workbooks.Add
            ' The whole grid is pasted, including unused trailing rows, which hold no values and
            ' show as empty cells.
            fnPasteArray(wb, x, 1, 1)
            app.Visible = True

        End Using

    End Sub

    ''' <summary>
    ''' This returns the same array when it already has at least righe rows. Otherwise it allocates
    ''' max(righe, twice the current rows), so 2001 rows needing 2010 becomes 4002. Array.Copy works
    ''' in row-major order with the column count unchanged, so every cell keeps its indices.
    ''' </summary>
    Private Function ndAllarga(x(,) As String, righe As Integer) As String(,)
        If x.GetLength(0) >= righe Then Return x
        Dim n(Math.Max(righe, x.GetLength(0) * 2) - 1, x.GetLength(1) - 1) As String
        Array.Copy(x, n, x.Length)
        Return n
    End Function

    Private Function ndStatoFisico(statoFisico As Integer) As String
        ' This looks up the display text for the state code in _list and gives "" when no value
        ' comes back.
        ndStatoFisico = nvl(db.fnExeScalar("Select value from _list where nameList='statoFisico' and code=" & statoFisico), "")
    End Function
    ''' <summary>
    ''' This joins the receiver's name, tax code, address, postcode, town and province into one cell
    ''' text, substituting "" only for a null name.
    ''' </summary>
    Private Function ndAziendaDes(dr As DataRow) As String
        Dim rtn As String = ""
        rtn = nvl(dr("desRagioneSociale"), "")
        rtn &= " CF: " & dr("desCodiceFiscale")
        rtn &= " Indirizzo: " & dr("desIndirizzo") & " " & dr("desNCivico")
        rtn &= " CAP: " & dr("desCAP")
        rtn &= " Comune: " & dr("desComune")
        rtn &= " Provincia: " & dr("desProvincia")
        Return rtn
    End Function
    Private Function ndAziendaTra(dr As DataRow) As String
        Dim rtn As String = ""
        rtn = nvl(dr("traRagioneSociale"), "")
        rtn &= " CF: " & dr("traCodiceFiscale")
        rtn &= " Indirizzo: " & dr("traIndirizzo") & " " & dr("traNCivico")
        rtn &= " CAP: " & dr("traCAP")
        rtn &= " Comune: " & dr("traComune")
        rtn &= " Provincia: " & dr("traProvincia")
        Return rtn
    End Function

    ''' <summary>
    ''' The target range is sized from the array's bounds, and a one-dimensional array fills a
    ''' single column. A 2001×21 grid at (1,1) gives "A1:U2001", so the whole array is assigned in
    ''' one call.
    ''' </summary>
    Public Sub fnPasteArray(ByVal wb As Excel.Workbook, ByVal arr As Array, ByVal row As Integer, ByVal col As Integer, Optional ByVal autoFit As Boolean = True)


        Dim numRows As Integer = arr.GetLength(0)
        Dim numCols As Integer
        If arr.Rank = 1 Then
            numCols = 1
        Else
            numCols = arr.GetLength(1)
        End If

        Dim destRange As String
        destRange = String.Format("{0}:{1}", _
        getColumnLetter(col) + CStr(row), _
        getColumnLetter(col + numCols - 1) + CStr(row + numRows - 1))

        wb.ActiveSheet.Range(destRange).Value = arr
        If (autoFit) Then
            wb.ActiveSheet.Columns.AutoFit()
        End If

    End Sub

    ''' <summary>
    ''' This covers one- and two-letter columns. For 28, (27 \ 26) + 64 gives "A" and (27 Mod 26) +
    ''' 65 gives "B", making "AB". For 52 it gives "AZ".
    ''' </summary>
    Public Function getColumnLetter(ByVal colNumber As Integer) As String
        If colNumber <= 26 Then
            Return Chr(64 + colNumber)
        Else
            Return Chr((colNumber - 1) \ 26 + 64) & Chr((colNumber - 1) Mod 26 + 65)
        End If
    End Function

End Module
