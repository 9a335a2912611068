Imports System.IO
Imports Xunit

''' <summary>
''' ns nsOffice on the Word and Excel stand-in, with the client's own templates (008 modelli).
''' </summary>
Public Class OfficeTests
    Private Function fnModello(nome As String) As String
        ' Copies the template to a random temp name with the same extension, so the template
        ' itself is never changed.
        Dim f As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() & Path.GetExtension(nome))
        File.Copy(Path.Combine(AppContext.BaseDirectory, "..", "..", "..", "..", "..", "008_nsRifiutiP", "src", "modelli", nome), f)
        Return f
    End Function

    <Fact>
    Public Sub WordTemplate_PlaceholdersReplaced_SavedAndReadBack()
        Dim f As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() & ".doc")
        ' A plain-text .doc holding a paragraph with two placeholders and a #shape ... #end block.
        ' The replacement uses the stories found by ndAnalyze, and it is expected to reach the
        ' text inside the block as well.
        File.WriteAllText(f, "DDT n. $protocollo$ del $data$" & vbLf & "#shape Destinatario" & vbLf & "$des$" & vbLf & "#end" & vbLf)
        Dim app As New ns.nsOffice.clsWordApp()
        Dim doc = app.fnOpenDoc(f)
        Dim storie = doc.ndAnalyze()
        doc.ndReplaceEveryWhereSuperFast(storie, "$des$", "Rossi Srl")
        doc.ndReplaceEveryWhereSuperFast(storie, "$protocollo$", "24.0007")
        doc.fnSave()
        doc.fnClose()
        app.fnQuit()
        Dim testo As String = File.ReadAllText(f)
        ' Only the replaced placeholders change, and $data$ stays as it was.
        Assert.Contains("DDT n. 24.0007 del $data$", testo)
        ' CR is removed so the check holds whichever line ending the save writes.
        Assert.Contains("#shape Destinatario" & vbLf & "Rossi Srl", testo.Replace(vbCr, ""))
    End Sub

    <Fact>
    Public Sub ExcelWorkbook_ArrayPastedAndSaved()
        Dim f As String = fnModello("registroCS.xls")
        Dim app As New ns.nsOffice.clsExcelApp()
        Dim wb = app.fnOpenXls(f)
        Dim dt As New DataTable
        dt.Columns.Add("carico", GetType(String))
        dt.Columns.Add("kg", GetType(Decimal))
        dt.Rows.Add("X", 12.5D)
        dt.Rows.Add("", 3D)
        ' The table is pasted at row 2, column 1, keeping the template's style. The checks expect
        ' the header "carico" in row 1 and the two data rows in rows 2 and 3.
        wb.fnPasteArray(dt, 2, 1, ns.nsOffice.clsExcelWorkbook.enPasteArrayType.keepStyle, False)
        wb.fnSave()
        wb.fnClose()
        app.fnQuit()
        ' A new application reopens the file, so the values come from what was saved.
        Dim wb2 = New ns.nsOffice.clsExcelApp().fnOpenXls(f)
        Assert.Equal("carico", CStr(wb2.ndCell(1, 1)))
        ' The leading apostrophe that can mark a text cell is trimmed before comparing.
        Assert.Equal("X", CStr(wb2.ndCell(2, 1)).TrimStart("'"c))
        Assert.Equal(12.5D, CDec(wb2.ndCell(2, 2)))
        Assert.Equal(3D, CDec(wb2.ndCell(3, 2)))
    End Sub
End Class
