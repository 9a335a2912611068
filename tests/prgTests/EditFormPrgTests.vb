Imports nsClient.modAvvio
Imports Xunit

''' <summary>
''' The edit forms' prg buttons (Salva impostazioni, Genera codice) and the layout that a form loads when it opens,
''' on the Aziende edit form of the client program, behind the expiry check.
''' </summary>
<Collection("client")>
Public Class EditFormPrgTests
    Private c As ClientFixture
    Public Sub New(c As ClientFixture)
        Me.c = c
    End Sub

    ''' <summary>Aziende's list, then Nuovo: the edit form of a new azienda.</summary>
    Private Function fnNuovaAzienda(f As Form) As nsRifiutiP.frmMAziende
        fnClick(f, "btnAziende")
        fnMembro(fnForm(Of nsRifiutiP.frmVAziende)(), "mnu").btnNuovo.PerformClick()
        Application.DoEvents()
        Return fnForm(Of nsRifiutiP.frmMAziende)()
    End Function

    Private Function fnColonna(m As Form) As DataGridViewColumn
        Return DirectCast(fnCtl(m, "aziende_sedi"), DataGridView).Columns("comune")
    End Function

    Private Sub fnChiudi()
        For Each frm In Application.OpenForms.Cast(Of Form).ToList
            frm.Close()
        Next
    End Sub

    <Fact>
    Public Sub SalvaImpostazioni_TheGridLayoutSavedByPrgLoadsAgain()
        Dim f = fnAvvia(c, "prg", "prg")
        Try
            Dim m = fnNuovaAzienda(f)
            Dim larghezza As Integer = 100 + CInt(RO.fnNewId() Mod 100)
            fnColonna(m).Width = larghezza
            fnMembro(m, "bttSalvaImpostazioni").PerformClick()
            m.Close()

            Assert.Equal(larghezza, fnColonna(fnNuovaAzienda(f)).Width)
        Finally
            fnChiudi()
        End Try
    End Sub

    <Fact>
    Public Sub GeneraCodice_CopiesTheRequiredFieldsAndTheDefaultsAsCode()
        Dim f = fnAvvia(c, "prg", "prg")
        Try
            Dim m = fnNuovaAzienda(f)
            Dim ragioneSociale = DirectCast(fnCtl(m, "ragioneSociale"), nsControls.ndTextBox)
            ragioneSociale.ndObbligatorio = True
            ragioneSociale.Text = "Rossi ""srl"""
            fnMembro(m, "bttGeneraCodice").PerformClick()

            Dim codice As String = Clipboard.GetText()
            Assert.StartsWith("parRis.lstCampiObbligatori.Add(""ragioneSociale"")" & vbNewLine & vbNewLine, codice)
            Assert.Contains("parRis.lstDefault.Add(""ragioneSociale"", ""Rossi """"srl"""""")", codice)
            Assert.Contains("parRis.lstDefault.Add(""destinatario"", False)", codice)
            ' closed without saving the change
            fnModale(Sub() m.Close(), Function(frm)
                                          If frm.GetType.Name <> "MessageBoxForm" Then Return False
                                          frm.DialogResult = DialogResult.No
                                          Return True
                                      End Function)
            Assert.True(m.IsDisposed)
        Finally
            fnChiudi()
        End Try
    End Sub

    ''' <summary>
    ''' The rule under the layouts: a form reads Settings.mdb first (the layout prg saved), then, for a normal user,
    ''' the user's own layout in _Settings, which wins.
    ''' </summary>
    <Fact>
    Public Sub Layout_PrgsLayoutForEveryone_AUsersOwnLayoutInSettingsWins()
        Dim f = fnAvvia(c, "prg", "prg")
        Dim larghezza As Integer = 100 + CInt(RO.fnNewId() Mod 100)
        Const sql As String = "delete from _Settings where chiave = 'frmMAziende.aziende_sedi' and id_users = (select id from _users where userName = 'Amministratore')"
        db.fnExeNonQuery(sql)
        Try
            Dim m = fnNuovaAzienda(f)
            fnColonna(m).Width = larghezza
            fnMembro(m, "bttSalvaImpostazioni").PerformClick()
            fnChiudi()

            f = fnAvvia(c, "Amministratore", "admin")
            m = fnNuovaAzienda(f)
            Assert.Equal(larghezza, fnColonna(m).Width)
            fnColonna(m).Width = larghezza + 20
            app.settings.save(app.settings.getKey(fnCtl(m, "aziende_sedi")), fnCtl(m, "aziende_sedi"))
            fnChiudi()

            Assert.Equal(larghezza + 20, fnColonna(fnNuovaAzienda(fnAvvia(c, "Amministratore", "admin"))).Width)
        Finally
            fnChiudi()
            db.fnExeNonQuery(sql)
        End Try
    End Sub
End Class
