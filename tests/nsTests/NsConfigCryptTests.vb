Imports System.IO
Imports Xunit

''' <summary>
''' The config reader that both programs start from, and the password hand-over from server to client.
''' </summary>
Public Class NsConfigCryptTests
    Private Function fnWrite(text As String) As String
        ' GetTempFileName creates an empty file, and WriteAllText then overwrites it; the caller
        ' gets its path.
        Dim f As String = Path.GetTempFileName()
        File.WriteAllText(f, text)
        Return f
    End Function

    <Fact>
    Public Sub ParTxt_ReadsKeyValueLines_TabsStripped_KeysCaseInsensitive()
        Dim p As New ns.clsParTxt
        ' The first key is followed by two tabs that are expected to be stripped. The line with no
        ' '=' is skipped. "pwd = a=b" is split only at the first '=', so its value keeps "a=b".
        ' That leaves three items from four lines.
        p.ndLoad(fnWrite("istanza" & vbTab & vbTab & "= 127.0.0.1" & vbCrLf & "Database = rifiuti" & vbCrLf & "riga senza uguale" & vbCrLf & "pwd = a=b" & vbCrLf))
        ' Lookups ignore case, so "ISTANZA" finds the key written as "istanza".
        Assert.Equal("127.0.0.1", p("ISTANZA"))
        Assert.Equal("rifiuti", p("database"))
        Assert.Equal("a=b", p("pwd"))
        Assert.Equal(3, p.ndLstItem.Count)
        Assert.False(p.ndContainsKey("riga senza uguale"))
    End Sub

    <Fact>
    Public Sub ParTxt_DuplicateKeyIsRefused()
        Dim p As New ns.clsParTxt
        ' Keys that differ only in case count as the same key, so the second line is expected to
        ' make ndLoad throw.
        Assert.Throws(Of ArgumentException)(Sub() p.ndLoad(fnWrite("user = a" & vbCrLf & "USER = b" & vbCrLf)))
    End Sub

    <Fact>
    Public Sub ParTxt_SaveReadsBackTheSameValues()
        Dim f As String = fnWrite("a = 1" & vbCrLf)
        Dim p As New ns.clsParTxt
        p.ndLoad(f)
        ' Setting a key that the file lacks adds it, and ndSave writes to the path that ndLoad
        ' used, which is why a fresh reader of f sees both keys.
        p("b") = "due"
        p.ndSave()
        Dim q As New ns.clsParTxt
        q.ndLoad(f)
        Assert.Equal("1", q("a"))
        Assert.Equal("due", q("b"))
    End Sub

    <Fact>
    Public Sub ParTxtForm_ARowAddedWithAnEmptyValue_IsSavedAsEmpty()
        Dim f As String = fnWrite("a = 1" & vbCrLf)
        Dim p As New ns.clsParTxt
        p.ndLoad(f)
        Using frm As New ns.frmParTxt(p)
            frm.Show()
            Dim dgv = DirectCast(frm.Controls.Find("dgv", True)(0), Windows.Forms.DataGridView)
            ' The new row is added straight to the grid's DataTable with a DBNull value; saving is
            ' expected to store it as an empty string next to the edited value of row 0.
            DirectCast(dgv.DataSource, DataTable).Rows.Add("b", DBNull.Value)
            dgv.Rows(0).Cells("value").Value = "2"
            DirectCast(frm.Controls.Find("tlsMenu", True)(0), Windows.Forms.ToolStrip).Items("btnSalva").PerformClick()
        End Using
        Dim q As New ns.clsParTxt
        q.ndLoad(f)
        Assert.Equal("2", q("a"))
        Assert.Equal("", q("b"))
    End Sub

    <Fact>
    Public Sub Crypt_DecryptGivesBackThePassword()
        Dim pwdCrypt As Byte() = ns._string.ndCrypt("Segreta.123")
        ' The encrypted bytes must differ from the plain bytes of the same text, and ndDecrypt
        ' followed by ndToStr must give the text back.
        Assert.NotEqual(ns._string.ndToByteArray("Segreta.123"), pwdCrypt)
        Assert.Equal("Segreta.123", ns._byteArray.ndToStr(ns._byteArray.ndDecrypt(pwdCrypt)))
        ' an accented password, decrypted as the client does it
        Assert.Equal("Perché.1", ns._byteArray.ndToStr(ns._byteArray.ndDecrypt(ns._string.ndCrypt("Perché.1")), ns.ndEnum.enTextEncoding.UTF8))
    End Sub
End Class
