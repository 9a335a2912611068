Imports Xunit

''' <summary>Amministrazione > Utenti: the list of _users and the user form.</summary>
<Collection("client")>
Public Class UtentiTests
    Private c As ClientFixture
    Public Sub New(c As ClientFixture)
        Me.c = c
    End Sub

    <Fact>
    Public Sub Utenti_NewUserSavedWithHashedPassword_Reopened_LogsIn_Deleted()
        Dim nome As String = "verdi" & Now.Ticks Mod 1000000
        Dim f = fnAvvia(c, "Amministratore", "admin")
        fnClick(f, "btnUsers")
        Dim v = fnForm(Of nsRifiutiP.frmVUsers)()
        Assert.Contains("Amministratore", fnColonna(v, "userName"))
        Assert.DoesNotContain("prg", fnColonna(v, "userName"))

        ' Nuovo: name, user name, the password through "Modifica password", administrator
        fnMenu(v).btnNuovo.PerformClick()
        Application.DoEvents()
        Dim m = fnForm(Of nsRifiutiP.frmMUsers)()
        fnScrivi(m, "nomeCompleto", "Giuseppe Verdi")
        fnScrivi(m, "userName", nome)
        m.tlsMenu.Items.Cast(Of ToolStripItem).First(Function(i) i.Text = "Modifica password").PerformClick()
        fnScrivi(m, "password", "Nabucco.1")
        fnSpunta(m, "flgAmministratore", True)
        Assert.Empty(fnSalva(m))
        Assert.True(m.IsDisposed)

        ' stored hashed as the login checks it, and listed
        Dim id As Long = CLng(nsClient.modAvvio.db.fnExeScalar("select id from _users where userName = '" & nome & "'"))
        Dim pwd As Byte() = nsClient.modAvvio.db.fnExeScalar("select password from _users where id = " & id)
        Assert.Equal(ns._byteArray.ndHashSHA1(ns._string.ndToByteArray("Nabucco.1", ns.ndEnum.enTextEncoding.UTF8)), pwd)
        Assert.Contains(nome, fnColonna(v, "userName"))

        ' Modifica reads it back; the name changed, the password (not touched) stays
        Assert.True(fnSeleziona(v, "userName", nome))
        fnMenu(v).btnModifica.PerformClick()
        Application.DoEvents()
        m = fnForm(Of nsRifiutiP.frmMUsers)()
        Assert.Equal("Giuseppe Verdi", fnTestoCampo(m, "nomeCompleto"))
        Assert.Equal(nome, fnTestoCampo(m, "userName"))
        Assert.True(fnSpuntato(m, "flgAmministratore"))
        fnScrivi(m, "nomeCompleto", "G. Verdi")
        Assert.Empty(fnSalva(m))
        Assert.Equal("G. Verdi", nsClient.modAvvio.db.fnExeScalar("select nomeCompleto from _users where id = " & id))
        Assert.Equal(pwd, nsClient.modAvvio.db.fnExeScalar("select password from _users where id = " & id))

        ' the new user logs in with the password given, and is an administrator
        Dim g = fnAvvia(c, nome, "Nabucco.1")
        Assert.True(fnVoce(g, "mnuAmministrazione").Available)

        ' the user changes the password: the old one is recognized, the new one stored as the login checks it
        Dim cp As New nsClient.frmMChangePassword(id)
        cp.Show()
        Application.DoEvents()
        fnScrivi(cp, "oldPassword", "Nabucco.1")
        fnScrivi(cp, "newPassword1", "Aida.2")
        fnScrivi(cp, "newPassword2", "Aida.2")
        Assert.Contains("Password cambiata con successo", String.Join(" | ", fnMessaggi(Sub() cp.bttSalva.PerformClick())))
        Assert.Equal(ns._byteArray.ndHashSHA1(ns._string.ndToByteArray("Aida.2", ns.ndEnum.enTextEncoding.UTF8)), nsClient.modAvvio.db.fnExeScalar("select password from _users where id = " & id))

        ' Elimina
        fnClick(g, "btnUsers")
        v = fnForm(Of nsRifiutiP.frmVUsers)()
        Assert.True(fnSeleziona(v, "userName", nome))
        fnMenu(v).btnElimina.PerformClick()
        Application.DoEvents()
        Assert.Equal(0, CInt(nsClient.modAvvio.db.fnExeScalar("select count(*) from _users where id = " & id)))
        Assert.DoesNotContain(nome, fnColonna(v, "userName"))
    End Sub

    <Fact>
    Public Sub Utenti_PrgListedOnlyToPrg()
        Dim f = fnAvvia(c, "prg", "prg")
        fnClick(f, "btnUsers")
        Assert.Contains("prg", fnColonna(fnForm(Of nsRifiutiP.frmVUsers)(), "userName"))
    End Sub
End Class
