Imports Xunit

''' <summary>Informazioni: the about box with the company name the program gives it.</summary>
<Collection("client")>
Public Class InfoTests
    Private c As ClientFixture
    Public Sub New(c As ClientFixture)
        Me.c = c
    End Sub

    ''' <summary>
    ''' The about box is modal, so it is driven by a clsDialoghi step.
    ''' </summary>
    <Fact>
    Public Sub Info_ShowsTheCompanyName()
        Dim f = fnAvvia(c, "Amministratore", "admin")
        Dim testo As String = Nothing
        Dim d As New clsDialoghi
        d.Passo(Of nsClient.frmAbout)(Sub(a)
                                          ' The text is taken from the box's first Label.
                                          ' AcceptButton closes the box, which lets the btnInfo
                                          ' click return.
                                          testo = a.Controls.OfType(Of Label).First.Text
                                          DirectCast(a.AcceptButton, Button).PerformClick()
                                      End Sub)
        d.Esegui(Sub() fnClick(f, "btnInfo"))
        Assert.Contains("Esempio Servizi Srl", testo)
        ' The about box is no longer open after its button was clicked.
        Assert.Null(fnForm(Of nsClient.frmAbout)())
    End Sub
End Class
