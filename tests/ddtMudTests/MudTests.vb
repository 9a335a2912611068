Imports System.Data.SqlClient
Imports nsClient.modAvvio
Imports Xunit

''' <summary>
''' The MUD job as a user runs it, behind the expiry check, on the real server: the MUD
''' button, the year typed in the InputBox, the sums written into a new workbook that the Excel
''' stand-in shows (writes to its output folder).
''' The scarichi (formulari with tipoRecord 2) are written with SQL by the test: a formulari save
''' through the server needs the customer's codiceCliente, which the server program's config lacks.
''' </summary>
<Collection("client")>
Public Class MudTests
    Private c As ClientFixture
    Private Shared caso As New Random

    Public Sub New(c As ClientFixture)
        Me.c = c
    End Sub

    Private Shared Sub fnFormulario(tipoRecord As Integer, data As Date, cer As String, kg As Decimal, kgVerificato As Object,
                                    idDes As Long, des As String, idTra As Long, tra As String)
        Using cmd As New SqlCommand("insert into formulari (id, tipoRecord, dataRegistrazione, dataFormulario, cer, descrizioneCer, statoFisico, " &
                                    "quantitaKg, quantitaKgVerificato, pesoDaVerificare, id_Aziende__Des, desRagioneSociale, desCodiceFiscale, desComune, " &
                                    "id_Aziende__Tra, traRagioneSociale, traComune) values (@id, @tipoRecord, @data, @data, @cer, @descrizioneCer, 2, " &
                                    "@kg, @kgVerificato, @pesoDaVerificare, @idDes, @des, @cf, 'Padova', @idTra, @tra, 'Vicenza')")
            cmd.Parameters.AddWithValue("@id", RO.fnNewId())
            cmd.Parameters.AddWithValue("@tipoRecord", tipoRecord)
            cmd.Parameters.AddWithValue("@data", data)
            cmd.Parameters.AddWithValue("@cer", cer)
            cmd.Parameters.AddWithValue("@descrizioneCer", "rifiuto " & cer)
            cmd.Parameters.AddWithValue("@kg", kg)
            cmd.Parameters.AddWithValue("@kgVerificato", If(kgVerificato, DBNull.Value))
            cmd.Parameters.AddWithValue("@pesoDaVerificare", kgVerificato IsNot Nothing)
            cmd.Parameters.AddWithValue("@idDes", idDes)
            cmd.Parameters.AddWithValue("@des", des)
            cmd.Parameters.AddWithValue("@cf", "CF" & idDes)
            cmd.Parameters.AddWithValue("@idTra", idTra)
            cmd.Parameters.AddWithValue("@tra", tra)
            db.fnExeNonQuery(cmd)
        End Using
    End Sub

    ''' <summary>
    ''' The MUD button; the year typed in the InputBox and confirmed. The messages shown are returned,
    ''' and the workbook shown (the rows of its cells), Nothing if none.
    ''' </summary>
    Private Function fnMud(f As Form, anno As String, ByRef messaggi As String) As List(Of String())
        Dim cartella = IO.Path.Combine(IO.Path.GetTempPath(), "stampeMud" & caso.Next(100000, 900000))
        Dim testi As String = ""
        Dim chiesto As Boolean = False
        Environment.SetEnvironmentVariable("OFFICE_STAMPE", cartella)
        Try
            Avvio.fnConDialoghi(Sub() Avvio.fnClick(f, "btnMUD"),
                                Sub(d)
                                    Dim txt = d.Controls.OfType(Of TextBox).FirstOrDefault
                                    If txt IsNot Nothing AndAlso Not chiesto Then
                                        chiesto = True
                                        Assert.Equal((Now.Year - 1).ToString, txt.Text)
                                        txt.Text = anno
                                        DirectCast(d.AcceptButton, Button).PerformClick()
                                    Else
                                        testi &= Avvio.fnTestoDialogo(d)
                                        d.Close()
                                    End If
                                End Sub)
        Finally
            Environment.SetEnvironmentVariable("OFFICE_STAMPE", Nothing)
        End Try
        Assert.True(chiesto)
        messaggi = testi
        If Not IO.Directory.Exists(cartella) Then Return Nothing
        Dim file = IO.Directory.GetFiles(cartella)
        Assert.Single(file)
        Dim righe = IO.File.ReadAllLines(file(0)).Where(Function(r) Not r.StartsWith("#sheet")).Select(Function(r) r.Split(ControlChars.Tab)).ToList
        IO.Directory.Delete(cartella, True)
        Return righe
    End Function

    Private Shared Function fnCella(riga As String(), col As Integer) As String
        If col >= riga.Length Then Return ""
        Return riga(col)
    End Function

    ''' <summary>The rows of the block of one CER code: from its heading row to the empty row after it.</summary>
    Private Shared Function fnBlocco(righe As List(Of String()), cer As String) As List(Of String())
        Dim i = righe.FindIndex(Function(r) r(0) = cer)
        Assert.True(i >= 0, "CER " & cer & " non nel MUD")
        Dim blocco As New List(Of String())
        Do While i < righe.Count AndAlso righe(i).Any(Function(x) x <> "")
            blocco.Add(righe(i))
            i += 1
        Loop
        Return blocco
    End Function

    ''' <summary>The kg on the row of that company in a block (destinatari list: col 3 starts with its name).</summary>
    Private Shared Function fnKg(blocco As List(Of String()), sezione As String, nome As String) As String
        Dim dentro = False
        For Each r In blocco
            If fnCella(r, 1) <> "" Then dentro = (r(1) = sezione)
            If dentro AndAlso fnCella(r, 3).StartsWith(nome & " CF:") Then Return fnCella(r, 2)
        Next
        Throw New Exception(nome & " non tra i " & sezione)
    End Function

    Private Shared Function fnNumero(testo As String) As Decimal
        Return Decimal.Parse(testo)
    End Function

    <Fact>
    Public Sub Mud_SumsPerCerAndPerDestinatarioInTheWorkbook_AlsoForAScaricoWithoutTrasportatore()
        Dim f = Avvio.fnAvvia(c, "Amministratore", "admin")
        Dim n = caso.Next(100000, 900000)
        Dim cer1 = "8" & n, cer2 = "9" & n
        Dim des1 = "Impianto Uno " & n, des2 = "Impianto Due " & n, tra = "Trasporti " & n
        Dim anno = 2012
        fnFormulario(2, New Date(anno, 2, 10), cer1, 100, Nothing, 11, des1, 21, tra)
        fnFormulario(2, New Date(anno, 6, 1), cer1, 50, Nothing, 12, des2, 21, tra)
        ' weighed again at the destination: the verified weight counts
        fnFormulario(2, New Date(anno, 12, 31), cer1, 30, 25D, 11, des1, 21, tra)
        fnFormulario(2, New Date(anno, 3, 3), cer2, 200, Nothing, 12, des2, 21, tra)
        ' a scarico saved with no trasportatore
        db.fnExeNonQuery("update formulari set id_Aziende__Tra = null, traRagioneSociale = null, traComune = null where cer = '" & cer2 & "'")
        ' not counted: another year, and a carico
        fnFormulario(2, New Date(anno + 1, 1, 1), cer1, 1000, Nothing, 11, des1, 21, tra)
        fnFormulario(1, New Date(anno, 5, 5), cer1, 1000, Nothing, 11, des1, 21, tra)

        Dim messaggi As String = ""
        Dim righe = fnMud(f, anno.ToString, messaggi)
        Assert.Equal("", messaggi)
        Assert.NotNull(righe)

        Dim b1 = fnBlocco(righe, cer1)
        Assert.Equal("2 - Solido non pulverulento", fnCella(b1(0), 1))
        Assert.Equal(175D, fnNumero(b1(0)(2)))
        Assert.Equal("rifiuto " & cer1, fnCella(b1(0), 3))
        Assert.Equal(125D, fnNumero(fnKg(b1, "destinatari", des1)))
        Assert.Equal(50D, fnNumero(fnKg(b1, "destinatari", des2)))
        Assert.Equal("", fnKg(b1, "trasportatori", tra))

        Dim b2 = fnBlocco(righe, cer2)
        Assert.Equal(200D, fnNumero(b2(0)(2)))
        Assert.Equal(200D, fnNumero(fnKg(b2, "destinatari", des2)))
        Assert.Throws(Of Exception)(Function() fnKg(b2, "destinatari", des1))
        ' the codes in order, each block apart from the next
        Assert.True(righe.IndexOf(b1(0)) < righe.IndexOf(b2(0)))
    End Sub

    <Fact>
    Public Sub Mud_YearOutOfRangeRefused()
        Dim f = Avvio.fnAvvia(c, "Amministratore", "admin")
        Dim messaggi As String = ""
        Assert.Null(fnMud(f, "2008", messaggi))
        Assert.Contains("L'anno non può essere antecedente al 2009", messaggi)
        Assert.Null(fnMud(f, (Now.Year + 1).ToString, messaggi))
        Assert.Contains("L'anno non può essere successivo all'anno in corso", messaggi)
        Assert.Null(fnMud(f, "duemila", messaggi))
        Assert.Contains("Anno non corretto", messaggi)
    End Sub
End Class
