Imports System.Reflection
Imports Xunit

''' <summary>
''' The client program's start steps (frmAvvio), begun behind the launcher check, with the real login:
''' the Amministrazione menu for administrators only, and the DDT button as the server's ddt setting says.
''' </summary>
<Collection("client")>
Public Class ClientProgramTests
    Private c As ClientFixture
    Public Sub New(c As ClientFixture)
        Me.c = c
    End Sub

    Private Shared Function fnVoce(f As Object, nome As String) As ToolStripItem
        Return f.GetType.GetProperty(nome, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(f)
    End Function

    <Fact>
    Public Sub Start_AdministratorSeesAmministrazione_NormalUserDoesNot_DdtAsTheServerSays()
        Dim f = c.fnAvvia("Amministratore", "admin")
        Assert.True(fnVoce(f, "mnuAmministrazione").Available)
        Assert.True(fnVoce(f, "btnDdt").Available)

        Dim u = nsClient.modAvvio.RO.fnNewRecord("_users", True, New Dictionary(Of String, Object)).dati
        u("userName") = "rossi" & u.id
        u("nomeCompleto") = "Mario Rossi"
        u("password") = ns._byteArray.ndHashSHA1(ns._string.ndToByteArray("rossi", ns.ndEnum.enTextEncoding.UTF8))
        u("flgAmministratore") = False
        Dim ris = nsClient.modAvvio.RO.fnSaveRecord(u, u, Nothing)
        Assert.Equal(nsServer.clsRemObjectB.enEsitoSalvataggio.salvato, ris.esitoSalvataggio)

        Dim g = c.fnAvvia(CStr(u("userName")), "rossi")
        Assert.False(fnVoce(g, "mnuAmministrazione").Available)
        Assert.True(fnVoce(g, "btnDdt").Available)
    End Sub
End Class
